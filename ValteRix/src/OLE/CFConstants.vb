Namespace OLE

    ''' <summary>
    ''' Constants of the compound file debug listing.
    ''' </summary>
    Friend Module CFConstants

        ''' <summary>
        ''' The format of the creation and modification times.
        ''' </summary>
        Public Const DATE_TIME_STRING_FORMAT As String = "yyyy-MM-dd HH:mm:ss"

        ''' <summary>
        ''' Shown in place of the control characters 1 and 5 that start some entry names.
        ''' </summary>
        Public Const CharReplacement As Char = "?"c

    End Module

End Namespace
