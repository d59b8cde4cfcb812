' Keeps AttributeListRecord values behind the ICollection interface and adds a byte parser, a
' diagnostic dump and a total size. Add keeps the list sorted, but ReadFrom stores records in the
' order they appear in the buffer. The list is therefore only known to be sorted after an Add.
Imports System.Collections.Generic
Imports System.Linq
Imports System.IO

Namespace DiscUtils.Ntfs
''' <summary>
''' The list of attributes describing a file.
''' </summary>
Public Class AttributeList

    Implements IByteArraySerializable, IDiagnosticTraceable, ICollection(Of AttributeListRecord)

#Region "Fields"

    Private ReadOnly _list As List(Of AttributeListRecord) = New List(Of AttributeListRecord)()

#End Region

#Region "Properties"

    Public ReadOnly Property Count As Int32 Implements ICollection(Of AttributeListRecord).Count
        Get
            Return Me._list.Count
        End Get
    End Property

    Public ReadOnly Property IsReadOnly As Boolean Implements ICollection(Of AttributeListRecord).IsReadOnly
        Get
            Return False
        End Get
    End Property

#End Region

#Region "Methods Public"

    ''' <summary>
    ''' The whole list is re-sorted after every insertion. This needs AttributeListRecord to be
    ''' comparable, and each added record costs a full sort.
    ''' </summary>
    Public Sub Add(ByVal item As AttributeListRecord) Implements ICollection(Of AttributeListRecord).Add
        Me._list.Add(item)
        Me._list.Sort()
    End Sub

    Public Sub Clear() Implements ICollection(Of AttributeListRecord).Clear
        Me._list.Clear()
    End Sub

    Public Function Contains(ByVal item As AttributeListRecord) As Boolean Implements ICollection(Of AttributeListRecord).Contains
        Return Me._list.Contains(item)
    End Function

    Public Sub CopyTo(ByVal array() As AttributeListRecord, ByVal arrayIndex As Int32) Implements ICollection(Of AttributeListRecord).CopyTo
        Me._list.CopyTo(array, arrayIndex)
    End Sub

    ''' <summary>
    ''' Each record is dumped two spaces deeper than the header line.
    ''' </summary>
    Public Sub Dump(writer As TextWriter, indent As String) Implements IDiagnosticTraceable.Dump
        writer.WriteLine(indent & "ATTRIBUTE LIST")
        For Each rec In Me._list
            rec.Dump(writer, indent & "  ")
        Next
    End Sub

    ''' <summary>
    ''' Totals each record's own Size; an empty list gives 0.
    ''' </summary>
    Public ReadOnly Property Size As Int32
        Get
            Dim sz As Integer = 0
            For Each rec In Me._list
                sz += rec.Size
            Next
            Return sz
        End Get
    End Property

    ''' <summary>
    ''' Replaces the contents by parsing records back to back from offset, stopping at the buffer
    ''' end or when a record reports a length of zero or less, and returns the bytes consumed. For
    ''' example, with 100 bytes after offset, records of 32 and 40 bytes and then a zero-length
    ''' result, i goes 0, 32, 72, and 72 is returned.
    ''' </summary>
    Public Function ReadFrom(ByVal buffer() As Byte, ByVal offset As Int32) As Int32 Implements IByteArraySerializable.ReadFrom
        Me._list.Clear()

        Dim i As Integer = 0
        While i < buffer.Length - offset
            Dim rec As New AttributeListRecord()
            Dim length As Integer = rec.ReadFrom(buffer, offset + i)
            ' A non-positive length would leave i unchanged and loop forever, so parsing stops
            ' here without adding this record.
            If length <= 0 Then
                Exit While
            End If
            i += length
            Me._list.Add(rec)
        End While

        Return i
    End Function

    Public Function Remove(ByVal item As AttributeListRecord) As Boolean Implements ICollection(Of AttributeListRecord).Remove
        Return Me._list.Remove(item)
    End Function

    Public Function GetEnumerator() As IEnumerator(Of AttributeListRecord) Implements IEnumerable(Of AttributeListRecord).GetEnumerator
        Return Me._list.GetEnumerator()
    End Function

    Private Function System_Collections_IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return Me._list.GetEnumerator()
    End Function

#End Region

End Class
End Namespace
