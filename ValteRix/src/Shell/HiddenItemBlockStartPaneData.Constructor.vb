Imports System.Text

Namespace Shell
Partial Public Class HiddenItemBlockStartPaneData
    ''' <summary>
    ''' Passes the encoding through to the base class unchanged.
    ''' </summary>
    Public Sub New(encoding As Encoding)
        MyBase.New(encoding)
    End Sub
End Class
End Namespace
