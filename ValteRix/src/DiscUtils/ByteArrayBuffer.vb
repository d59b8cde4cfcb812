Imports System.Collections.Generic

Namespace DiscUtils
''' <summary>
''' A buffer held in a byte array in memory, stored as one extent over its whole capacity.
''' </summary>
Public Class ByteArrayBuffer
    Inherits Buffer

    ''' <summary>
    ''' The backing array. SetCapacity swaps it for a resized copy, so after the buffer grows, the
    ''' array passed to New no longer sees writes.
    ''' </summary>
    Private _data As Byte()

    Public Sub New(data As Byte())
        _data = data
    End Sub

    Public Overrides ReadOnly Property CanRead As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property CanWrite As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property Capacity As Long
        Get
            Return _data.Length
        End Get
    End Property

    Public Overrides Iterator Function GetExtentsInRange(start As Long, count As Long) As IEnumerable(Of StreamExtent)
        Dim first As Long = Math.Max(start, 0)
        ' The range is clipped to the array. For example, start 10 and count 20 on 16 bytes gives
        ' first 10 and last 16, so one extent (10, 6). A range wholly past the end yields nothing.
        Dim last As Long = Math.Min(start + count, _data.Length)
        If last > first Then
            Yield New StreamExtent(first, last - first)
        End If
    End Function

    Public Overrides Function Read(pos As Long, buffer() As Byte, offset As Integer, count As Integer) As Integer
        If pos >= _data.Length Then
            Return 0
        End If
        ' Reads only what remains. With 16 bytes, pos 12 and count 10, it copies 4 bytes and
        ' returns 4.
        Dim numRead As Integer = CInt(Math.Min(count, _data.Length - pos))
        Array.Copy(_data, pos, buffer, offset, numRead)
        Return numRead
    End Function

    Public Overrides Sub SetCapacity(value As Long)
        ' CInt throws above Integer.MaxValue. A smaller value drops the tail bytes.
        Array.Resize(_data, CInt(value))
    End Sub

    ''' <summary>
    ''' A write past the end extends the buffer to hold it.
    ''' </summary>
    Public Overrides Sub Write(pos As Long, buffer() As Byte, offset As Integer, count As Integer)
        ' The buffer grows to exactly pos + count. A write of 4 bytes at 20 into 16 bytes gives
        ' 24, and bytes 16 to 19 stay zero.
        If pos + count > _data.Length Then
            SetCapacity(pos + count)
        End If
        Array.Copy(buffer, offset, _data, pos, count)
    End Sub
End Class
End Namespace
