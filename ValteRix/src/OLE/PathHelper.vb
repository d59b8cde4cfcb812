Namespace OLE

    ''' <summary>
    ''' Helpers for Windows' long path prefix.
    ''' </summary>
    Friend NotInheritable Class PathHelper

        ''' <summary>
        ''' Win32 file functions do not normalize paths with this prefix, which lifts the MAX_PATH
        ''' limit.
        ''' </summary>
        Private Const LongPathPrefix As String = "\\?\"

        ''' <summary>
        ''' The comparison is ordinal, so only these exact four characters match.
        ''' </summary>
        Public Shared Function HasLongPathPrefix(ByVal path As String) As Boolean
            Return path.StartsWith(LongPathPrefix, StringComparison.Ordinal)
        End Function

        ''' <summary>
        ''' The prefix is added unconditionally, so a path that already has it gets it twice.
        ''' </summary>
        Public Shared Function AddLongPathPrefix(ByVal path As String) As String
            Return LongPathPrefix & path
        End Function

    End Class

End Namespace
