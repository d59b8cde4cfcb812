' Reads consecutive hidden-item blocks from the stream into this list until the stream ends or an
' unrecognised id appears. TryRead reports False on truncated or invalid blocks instead of
' throwing.
Imports System.IO
Imports System.Text
Imports ValteRix.Extensions

Namespace Shell
Public Class HiddenItems
    Inherits List(Of HiddenItem)
    Implements IBinaryTryReadable

    Private ReadOnly _encoding As Encoding

    Public Sub New(encoding As Encoding)
        _encoding = encoding
    End Sub

    Public Function TryRead(reader As BinaryReader) As Boolean Implements IBinaryTryReadable.TryRead
        Try
            While (reader.BaseStream.Position < reader.BaseStream.Length)
                Dim itemStartPosition = reader.BaseStream.Position
                Dim itemSize As UInteger = reader.ReadUInt16()

                ' Rejects a block whose declared size runs past the end of the stream; for
                ' example, a size of 40 starting at position 100 in a 120-byte stream fails.
                If (itemStartPosition + itemSize > reader.BaseStream.Length) Then
                    Return False
                End If

                ' Skips the two bytes between the size and the 32-bit id.
                reader.Skip(2)

                Dim itemId = CType(reader.ReadInt32(), HiddenItemId)

                Dim item = HiddenItemFactory.Create(itemId, _encoding)
                If (item Is Nothing) Then
                    Exit While
                End If

                ' Rewinds so the block's own ReadFrom sees its size header.
                reader.BaseStream.Position = itemStartPosition
                item.ReadFrom(reader)

                If (item.IsValid) Then
                    Me.Add(item)
                Else
                    Return False
                End If
            End While

            Return True
        Catch
            Return False
        End Try
    End Function
End Class
End Namespace
