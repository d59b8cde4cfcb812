Namespace Shell
    ''' <summary>
    ''' The type byte that starts an item's data.
    ''' </summary>
    Public Enum ItemIDType
        Type00 = &H0
        RootFolder = &H1F
        VolumeName = &H2F
        FolderEntry = &H31
        FileEntry = &H32
        Uri = &H61
        NetworkShare = &HC3
        ''' <summary>
        ''' No type byte takes this value; it stands for an item without data.
        ''' </summary>
        Unknown = -1
    End Enum
End Namespace
