Namespace Encoders
Partial Public Class Ascii85
    ' Appends s to the builder, first breaking the line if s would take it past charsPerLine.
    ' linePos counts the characters on the current line; s is never split, so the marks stay whole.
    Private Sub AppendString(sb As Text.StringBuilder, s As String)
        If linePos + s.Length > charsPerLine Then
            sb.Append(ControlChars.Lf)
            linePos = 0
        End If
        sb.Append(s)
        linePos += s.Length
    End Sub

    Private Sub AppendChar(sb As Text.StringBuilder, c As Char)
        AppendString(sb, c)
    End Sub
End Class
End Namespace
