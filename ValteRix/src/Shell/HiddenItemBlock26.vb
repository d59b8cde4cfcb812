' Reads the header, a discarded 4-byte value and three Int64 values passed through
' DateConverter.FromFiletime, whatever the Version. It then jumps to the block's final two bytes
' for OffsetCheck.
Imports System.IO
Namespace Shell

    Public Class HiddenItemBlock26
        Inherits HiddenItem

        Public Sub New(encoding As System.Text.Encoding)
            MyBase.New(encoding)
        End Sub

        Public Property UnknownTime1 As Date
        Public Property UnknownTime2 As Date
        Public Property UnknownTime3 As Date

        Public Overrides Sub ReadFrom(reader As BinaryReader)
            Try
                Dim unknown As Int32

                MyBase.ReadFrom(reader)
                unknown = reader.ReadInt32()
                Me.UnknownTime1 = DateConverter.FromFiletime(reader.ReadInt64())
                Me.UnknownTime2 = DateConverter.FromFiletime(reader.ReadInt64())
                Me.UnknownTime3 = DateConverter.FromFiletime(reader.ReadInt64())

                ' In order to calculate the offset of OffsetCheck :/
                reader.BaseStream.Seek(Me.BlockOffset + CLng(Me.BlockSize) - 2, SeekOrigin.Begin)
                ' The absolute seek moves backwards if BlockSize is smaller than the bytes
                ' consumed. Any exception, such as reading past the stream end, sets IsValid
                ' False.
                Me.OffsetCheck = reader.ReadUInt16()
            Catch
                MyBase.IsValid = False
            End Try
        End Sub

    End Class

End Namespace
