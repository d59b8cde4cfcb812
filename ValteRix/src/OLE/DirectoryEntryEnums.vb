Namespace OLE

    ''' <summary>
    ''' The color of a directory entry's node in the red-black tree of its storage.
    ''' </summary>
    Public Enum DEColor
        Red = 0
        Black = 1
    End Enum

    ''' <summary>
    ''' The object type of a directory entry.
    ''' </summary>
    Public Enum STGType
        Invalid = 0
        Storage = 1
        Stream = 2
        LockBytes = 3
        [Property] = 4
        Root = 5
    End Enum

    ''' <summary>
    ''' The table a chain of sector IDs is followed in.
    ''' </summary>
    Public Enum ChainType
        RegularStream
        Ministream
        FatAllocTable
        Difat
    End Enum

End Namespace
