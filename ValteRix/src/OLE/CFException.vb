Namespace OLE

    ''' <summary>
    ''' Thrown when a compound file cannot be loaded.
    ''' </summary>
    Public Class CFException
        Inherits Exception

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

    End Class

    ''' <summary>
    ''' Thrown when a compound file's structures are damaged.
    ''' </summary>
    Public Class CFCorruptedFileException
        Inherits CFException

        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub

    End Class

End Namespace
