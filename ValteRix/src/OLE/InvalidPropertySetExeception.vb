Namespace OLE

    ''' <summary>
    ''' Thrown when a property set stream's header is not valid.
    ''' </summary>
    Public Class InvalidPropertySetExeception
        Inherits Exception

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

    End Class

End Namespace
