Imports System.Collections.Generic

Namespace DiscUtils
Public Class SubBuffer
    Inherits Buffer

    Private ReadOnly _first As Long
    Private ReadOnly _length As Long
    Private ReadOnly _parent As IBuffer

    Public Sub New(parent As IBuffer, first As Long, length As Long)
        _parent = parent
        _first = first
        _length = length

        ' Only the upper end is checked against the parent: the window may end exactly at the
        ' parent's capacity, but with a parent capacity of 100, first = 90 and length = 20 give
        ' 110 and throw.
        If (first + length) > _parent.Capacity Then
            Throw New ArgumentException("Sub-buffer extends beyond end of parent buffer")
        End If
    End Sub

    Public Overrides ReadOnly Property CanRead As Boolean
        Get
            Return _parent.CanRead
        End Get
    End Property

    Public Overrides ReadOnly Property CanWrite As Boolean
        Get
            Return _parent.CanWrite
        End Get
    End Property

    Public Overrides ReadOnly Property Capacity As Long
        Get
            Return _length
        End Get
    End Property

    ''' <summary>
    ''' The parent's extents are fetched for the window's own range and then shifted by WrapExtents,
    ''' so callers see positions relative to the window.
    ''' </summary>
    Public Overrides ReadOnly Property Extents As IEnumerable(Of StreamExtent)
        Get
            Return WrapExtents(_parent.GetExtentsInRange(_first, _length))
        End Get
    End Property

    Public Overrides Sub Flush()
        _parent.Flush()
    End Sub

    Public Overrides Function GetExtentsInRange(start As Long, count As Long) As IEnumerable(Of StreamExtent)
        Dim absStart As Long = _first + start
        ' The end is clipped to the window's end. For example, with _first = 10 and _length = 50,
        ' a call with start = 40 and count = 30 gives absStart = 50 and absEnd = Min(80, 60) = 60,
        ' so 10 bytes are queried.
        Dim absEnd As Long = Math.Min(absStart + count, _first + _length)
        Return WrapExtents(_parent.GetExtentsInRange(absStart, absEnd - absStart))
    End Function

    Public Overrides Function Read(pos As Long, buffer() As Byte, offset As Integer, count As Integer) As Integer
        If count < 0 Then
            Throw New ArgumentOutOfRangeException("count", "Attempt to read negative bytes")
        End If

        ' A position at or past the window's end returns 0, which is what ends the loop in
        ' Utilities.ReadFully.
        If pos >= _length Then
            Return 0
        End If

        ' The count is cut to the bytes left in the window and kept within Integer. With _length =
        ' 50, pos = 45 and count = 10, only 5 bytes are asked of the parent.
        Return _parent.Read(pos + _first, buffer, offset, CInt(Math.Min(count, Math.Min(_length - pos, Int32.MaxValue))))
    End Function

    Public Overrides Sub SetCapacity(value As Long)
        ' The window's size is fixed at construction.
        Throw New NotSupportedException("Attempt to change capacity of sub-buffer")
    End Sub

    Public Overrides Sub Write(pos As Long, buffer() As Byte, offset As Integer, count As Integer)
        If count < 0 Then
            Throw New ArgumentOutOfRangeException("count", "Attempt to write negative bytes")
        End If

        ' Unlike Read, Write does not truncate: a write that would put any byte past the window's
        ' end throws instead.
        If pos + count > _length Then
            Throw New ArgumentOutOfRangeException("pos", "Attempt to write beyond end of file")
        End If

        _parent.Write(pos + _first, buffer, offset, count)
    End Sub

    Private Iterator Function WrapExtents(extents As IEnumerable(Of StreamExtent)) As IEnumerable(Of StreamExtent)
        For Each extent As StreamExtent In extents
            ' Only the start is moved back by _first; the length of each extent is passed through
            ' unchanged.
            Yield New StreamExtent(extent.Start - _first, extent.Length)
        Next
    End Function
End Class
End Namespace
