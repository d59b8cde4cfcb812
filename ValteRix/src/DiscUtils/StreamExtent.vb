Namespace DiscUtils
''' <summary>
''' A run of stored bytes within a buffer: where it starts and how many bytes it covers.
''' </summary>
Public NotInheritable Class StreamExtent

    Public Sub New(start As Long, length As Long)
        Me.Start = start
        Me.Length = length
    End Sub

    Public ReadOnly Property Start As Long

    Public ReadOnly Property Length As Long
End Class
End Namespace
