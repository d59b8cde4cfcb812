' Reads one length-prefixed item identifier into the ItemID that was passed to the constructor.
Imports System.IO
Imports System.Runtime.InteropServices

Namespace Shell
Public Class ItemIDReader
    Implements IBinaryReadable

    Private ReadOnly _itemID As ItemID

    Public Sub New(item As ItemID)
        _itemID = item
    End Sub

    Public ReadOnly Property Item As ItemID
        Get
            Return _itemID
        End Get
    End Property

    Public Sub ReadFrom(reader As BinaryReader) Implements IBinaryReadable.ReadFrom
        Dim itemSize As UInt16 = reader.ReadUInt16()
        ' Marshal.SizeOf gives 2, the width of the size prefix.
        Dim dataSize = Marshal.SizeOf(Of UInt16)(itemSize)

        ' The size counts the prefix, so 0x14 reads 18 bytes; a size of 0 or 2 leaves Data as
        ' Nothing, which ends the list.
        If (itemSize > dataSize) Then
            Me.Item.Data = reader.ReadBytes(itemSize - dataSize)
        End If
    End Sub
End Class
End Namespace
