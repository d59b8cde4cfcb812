' Reads the block through the base parser; an exception leaves it flagged invalid instead of
' surfacing to the caller.
Imports System.IO

Namespace Shell
Partial Public Class HiddenItemBlockUrlQuery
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
