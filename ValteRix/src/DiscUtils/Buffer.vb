Imports System.Collections.Generic
Imports System.Linq


Namespace DiscUtils

''' <summary>
''' Base for byte stores addressed by a Long position. Inheriting MarshalByRefObject lets instances
''' be used by reference across application-domain boundaries. Derived classes supply reading,
''' writing, capacity and extents. Clear, Flush and Extents have default behavior.
''' </summary>
Public MustInherit Class Buffer
    Inherits MarshalByRefObject
    Implements IBuffer


    ''' <summary>
    ''' Gets all stored extents within the <see cref="Buffer"/>.
    ''' 
    ''' The default implement of this method returns a single extent for the
    ''' whole buffer.  Derived classes should override this method if they
    ''' can store the buffer sparsely.
    ''' </summary>
    ''' <value>The collection of stored extents</value>
    Public Overridable ReadOnly Property Extents() As IEnumerable(Of StreamExtent)
        Get
            ' This is evaluated on each access, so it covers 0 up to whatever the capacity is at
            ' that moment.
            Return Me.GetExtentsInRange(0, Me.Capacity)
        End Get
    End Property

    ''' <summary>
    ''' Gets all stored extents within a section of the <see cref="Buffer"/>.
    ''' </summary>
    ''' <param name="start">The first byte in the region to get extents for</param>
    ''' <param name="count">The number of bytes in the region to get extents for</param>
    ''' <returns>An enumeration of stored extents</returns>
    Public MustOverride Function GetExtentsInRange(
                               ByVal start As Long,
                               ByVal count As Long) As IEnumerable(Of StreamExtent) _
                           Implements IBuffer.GetExtentsInRange

    ''' <summary>
    ''' Reads data from the buffer.
    ''' </summary>
    ''' <param name="pos">The offset within the buffer to start reading</param>
    ''' <param name="buffer">The destination buffer</param>
    ''' <param name="offset">The start offset within the destination buffer</param>
    ''' <param name="count">The number of bytes to read</param>
    ''' <returns>The number of bytes bytes read</returns>
    Public MustOverride Function Read(
                             ByVal pos As Long,
                             ByVal buffer() As Byte,
                             ByVal offset As Integer,
                             ByVal count As Integer) As Integer _
                         Implements IBuffer.Read

    ''' <summary>
    ''' Clears data from the buffer.
    ''' </summary>
    ''' <param name="pos">The offset within the buffer to start clearing</param>
    ''' <param name="count">The number of bytes to clear</param>
    ''' <remarks>
    ''' The default implementation of this method writes actual zero bytes.
    ''' When possible, derived classes should override this method and mark
    ''' the region as cleared without writing zeros to the underlying store.
    ''' </remarks>
    Public Overridable Sub Clear(ByVal pos As Long, ByVal count As Integer)
        ' A zero-filled array of count bytes is allocated, so memory use grows with count. A count
        ' of 0 writes an empty array. The call goes through the derived Write, so it succeeds or
        ' fails as Write does for the same range.
        Me.Write(pos, New Byte(count - 1) {}, 0, count)
    End Sub

    ''' <summary>
    ''' Writes data to this buffer.
    ''' </summary>
    ''' <param name="pos">The offset to start writing</param>
    ''' <param name="buffer">The buffer to write</param>
    ''' <param name="offset">Offset within the buffer to copy from</param>
    ''' <param name="count">The number of bytes to write</param>
    Public MustOverride Sub Write(
                             ByVal pos As Long,
                             ByVal buffer() As Byte,
                             ByVal offset As Integer,
                             ByVal count As Integer) _
                         Implements IBuffer.Write

    ''' <summary>
    ''' Whether the buffer can be read.
    ''' </summary>
    Public MustOverride ReadOnly Property CanRead() As Boolean _
        Implements IBuffer.CanRead

    ''' <summary>
    ''' Whether the buffer can be written.
    ''' </summary>
    Public MustOverride ReadOnly Property CanWrite() As Boolean _
        Implements IBuffer.CanWrite

    ''' <summary>
    ''' Sets the capacity of this buffer, truncating or extending (with <c>0x00</c>
    ''' bytes) as needed.
    ''' </summary>
    ''' <param name="value">The capacity of the buffer.</param>
    Public MustOverride Sub SetCapacity(ByVal value As Long) _
        Implements IBuffer.SetCapacity

    ''' <summary>
    ''' Gets the capacity of this buffer.
    ''' </summary>
    Public MustOverride ReadOnly Property Capacity() As Long _
        Implements IBuffer.Capacity

    ''' <summary>
    ''' Flushes pending changes to this buffer.
    ''' </summary>
    ''' <remarks>
    ''' By default this method does nothing.
    ''' It should be overridden to flush data in buffers that implement caching.
    ''' </remarks>
    Public Overridable Sub Flush() _
        Implements IBuffer.Flush
    End Sub

End Class

End Namespace
