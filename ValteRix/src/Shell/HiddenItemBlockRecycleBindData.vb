' Reads the block through the base parser and, if that throws, marks the block invalid instead of
' letting the exception escape.
Imports System.IO

Namespace Shell
Partial Public Class HiddenItemBlockRecycleBindData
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
