Namespace Shell
    ''' <summary>
    ''' Thrown when an item ID list cannot be read from the data given.
    ''' </summary>
    Public Class InvalidItemIDListException
        Inherits Exception

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class
End Namespace
