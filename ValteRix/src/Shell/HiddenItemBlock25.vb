' Reads the header, a 4-byte value that is then discarded, and two Int64 values passed through
' DateConverter.FromFiletime. A third one is read only when Version is 1. It then seeks to the
' block's last two bytes for OffsetCheck.
Imports System.IO
Namespace Shell

    Public Class HiddenItemBlock25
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

                ' Only on specific version
                If Me.Version = 1 Then
                    Me.UnknownTime3 = DateConverter.FromFiletime(reader.ReadInt64())
                End If

                ' In order to calculate the offset of OffsetCheck :/
                reader.BaseStream.Seek(Me.BlockOffset + CLng(Me.BlockSize) - 2, SeekOrigin.Begin)
                ' The seek targets BlockOffset + BlockSize - 2. For example, offset 100 and size
                ' 40 read bytes 138 and 139, and anything between is skipped. Any failure sets
                ' IsValid False.
                Me.OffsetCheck = reader.ReadUInt16()
            Catch
                MyBase.IsValid = False
            End Try
        End Sub

    End Class

End Namespace
