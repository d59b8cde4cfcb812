' Parses the block with the base reader; any exception is swallowed and turns into IsValid =
' False.
Imports System.IO

Namespace Shell
Partial Public Class HiddenItemBlockStartPaneData
    Inherits HiddenItem

    Public Overrides Sub ReadFrom(reader As BinaryReader)
        Try
            MyBase.ReadFrom(reader)
        Catch
            IsValid = False
        End Try
    End Sub
End Class
End Namespace
