' Parses a shell item identifier list into ItemID entries, keeping the reader and start offset so
' that ToArray can later re-read the raw bytes. Parsing is delegated to ItemIDReader once per
' entry.
Imports System.IO

Namespace Shell
Public Class ItemIDList
    Implements IBinaryReadable

    Private _reader As BinaryReader
    Private ReadOnly _itemIds As New List(Of ItemID)
    Private ReadOnly _length As Int32
    Private _offset As Int64

    Public Sub New(length As Int16)
        _length = length
    End Sub

    Public Sub New(length As Int32)
        _length = length
    End Sub

    Public ReadOnly Property Items As List(Of ItemID)
        Get
            Return _itemIds
        End Get
    End Property

    Public ReadOnly Property Length As Int32
        Get
            Return _length
        End Get
    End Property

    Public ReadOnly Property Offset As Int64
        Get
            Return _offset
        End Get
    End Property

    Public Sub ReadFrom(reader As BinaryReader) Implements IBinaryReadable.ReadFrom
        ' Compares the declared length with the whole stream length, not with the bytes left after
        ' the current position.
        If (Me._length > reader.BaseStream.Length) Then
            Throw New InvalidItemIDListException("Insufficient data.")
        End If

        _reader = reader
        _offset = reader.BaseStream.Position

        ' A zero length leaves Items empty, but the reader and offset are still stored so that
        ' ToArray returns an empty array.
        If (Me._length = 0) Then
            Exit Sub
        End If

        ParseItemIDs(reader)
    End Sub

    ''' <summary>
    ''' Seeks the stored reader back to the list start, so the reader must still be open and it ends
    ''' up positioned after the list.
    ''' </summary>
    Public Function ToArray() As Byte()
        _reader.BaseStream.Seek(_offset, SeekOrigin.Begin)
        Return _reader.ReadBytes(_length)
    End Function

    Private Sub ParseItemIDs(reader As BinaryReader)
        Try
            Dim item As ItemID

            ' Reading stops at the first entry whose size is 2 or less; entries are not bounded by
            ' _length.
            While True
                item = New ItemID()

                Dim itemReader = New ItemIDReader(item)
                itemReader.ReadFrom(reader)

                If (item.Data Is Nothing) Then
                    Exit While
                End If

                _itemIds.Add(item)
            End While
        Catch
            Throw
        End Try
    End Sub
End Class
End Namespace
