Namespace OLE

    ''' <summary>
    ''' Argument values of <see cref="NativeMethods.CreateFile"/>, as Windows defines them.
    ''' </summary>
    Friend NotInheritable Class NativeConstants

        <Flags>
        Public Enum EFileAccess As UInteger
            ''' <summary>
            ''' This is the only access right defined, so handles from CreateFile are read-only.
            ''' </summary>
            GenericRead = &H80000000UI
        End Enum

        <Flags>
        Public Enum EFileShare As UInteger
            ''' <summary>
            ''' Read sharing lets other handles read the file while this one is open.
            ''' </summary>
            Read = &H1
        End Enum

        Public Enum ECreationDisposition As UInteger
            ''' <summary>
            ''' OpenExisting makes CreateFile fail when the file is absent, instead of creating it.
            ''' </summary>
            OpenExisting = 3
        End Enum

        <Flags>
        Public Enum EFileAttributes As UInteger
            Normal = &H80
        End Enum

    End Class

End Namespace
