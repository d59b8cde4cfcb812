' Base header fields are filled, then IsValid always ends False. No exception leaves ReadFrom,
' because the catch-all covers both the thrown one and any header read failure.
Imports System.IO
Namespace Shell

    Public Class HiddenItemBlock1D
        Inherits HiddenItem

        Public Sub New(encoding As System.Text.Encoding)
            MyBase.New(encoding)
        End Sub

        Public Overrides Sub ReadFrom(reader As BinaryReader)
            Try
                MyBase.ReadFrom(reader)
                Throw New InvalidOperationException("Block doesn't contains any relevant information")
            Catch
                MyBase.IsValid = False
            End Try
        End Sub

    End Class

End Namespace
