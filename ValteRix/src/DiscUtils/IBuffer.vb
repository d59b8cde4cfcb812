Imports System.Collections.Generic

Namespace DiscUtils

''' <summary>
''' A byte store addressed by a Long position, as Buffer implements it.
''' </summary>
Public Interface IBuffer
    ReadOnly Property CanRead() As Boolean
    ReadOnly Property CanWrite() As Boolean
    ReadOnly Property Capacity() As Long
    Function Read(ByVal pos As Long, ByVal buffer() As Byte, ByVal offset As Integer, ByVal count As Integer) As Integer
    Sub Write(ByVal pos As Long, ByVal buffer() As Byte, ByVal offset As Integer, ByVal count As Integer)
    Sub SetCapacity(ByVal value As Long)
    Function GetExtentsInRange(ByVal start As Long, ByVal count As Long) As IEnumerable(Of StreamExtent)
    Sub Flush()
End Interface

End Namespace
