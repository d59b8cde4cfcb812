' Delegates parsing to the base reader, and a failure while reading marks the block invalid rather
' than propagating.
Imports System.IO

Namespace Shell
Partial Public Class HiddenItemBlockUrlFragment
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
