' Reads only the header, then seeks straight to BlockOffset + BlockSize - 2 for OffsetCheck. For
' offset 0 and size 20, that reads bytes 18 and 19. Failures set IsValid False.
Imports System.IO
Namespace Shell

    Public Class HiddenItemBlock29
        Inherits HiddenItem

        Public Sub New(encoding As System.Text.Encoding)
            MyBase.New(encoding)
        End Sub

        Public Overrides Sub ReadFrom(reader As BinaryReader)
            Try
                MyBase.ReadFrom(reader)
                reader.BaseStream.Seek(Me.BlockOffset + CLng(Me.BlockSize) - 2, SeekOrigin.Begin)
                Me.OffsetCheck = reader.ReadUInt16()
            Catch
                MyBase.IsValid = False
            End Try
        End Sub

    End Class

End Namespace
