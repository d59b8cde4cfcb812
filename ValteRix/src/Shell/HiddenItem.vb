' Base for the shell hidden-item block readers. ReadFrom records where the block starts, reads an
' 8-byte header (UInt16 size, UInt16 version, Int32 id) and marks the block valid. Subclasses then
' read further or clear IsValid.
Imports System.IO
Imports System.Text

Namespace Shell

    Public MustInherit Class HiddenItem

        Implements IBinaryReadable

        Protected _encoding As Encoding

        Public Sub New(encoding As Encoding)
            Me._encoding = encoding
        End Sub

        Public Property BlockOffset As Long
        Public Property BlockSize As UShort
        Public Property Id As HiddenItemId
        Public Property IsValid As Boolean
        Public Property OffsetCheck As UShort
        Public Property Version As UShort

        Public Overridable Sub ReadFrom(reader As BinaryReader) Implements IBinaryReadable.ReadFrom
            Me.IsValid = True
            ' The position is captured before any read, so subclasses can seek to BlockOffset +
            ' BlockSize - 2 for OffsetCheck.
            Me.BlockOffset = reader.BaseStream.Position
            Me.BlockSize = reader.ReadUInt16
            Me.Version = reader.ReadUInt16
            Me.Id = CType(reader.ReadInt32, HiddenItemId)
        End Sub

    End Class

End Namespace
