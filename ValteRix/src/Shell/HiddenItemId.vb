Namespace Shell
    ''' <summary>
    ''' Signatures of the 0xBEEF extension blocks.
    ''' </summary>
    Public Enum HiddenItemId As Int32
        ''' <summary>
        ''' Hex literals above &amp;H7FFFFFFF are Integer in VB, so every member is a negative
        ''' Int32. CInt of the same bits read as a UInt32 overflows, so a signature must be read as
        ''' Int32 before it is compared.
        ''' </summary>
        Empty = &HBEEF0000
        UrlFragment = &HBEEF0001
        UrlQuery = &HBEEF0002
        Junction = &HBEEF0003
        IdFolderEx = &HBEEF0004
        DocFindData = &HBEEF0005
        Personalized = &HBEEF0006
        Recycle2 = &HBEEF0007
        RecycleBindData = &HBEEF0008
        RecycleBinOriginal = &HBEEF0009
        ParentFolder = &HBEEF000A
        StartPaneData = &HBEEF000B
        NavigateMarker = &HBEEF000C
        ''' <summary>
        ''' The low word is the block number. Numbers with no member, such as &amp;HBEEF000D, make
        ''' Enum.IsDefined return False.
        ''' </summary>
        Beef000E = &HBEEF000E
        Beef0010 = &HBEEF0010
        Beef0013 = &HBEEF0013
        Beef0014 = &HBEEF0014
        Beef0016 = &HBEEF0016
        Beef0017 = &HBEEF0017
        Beef0019 = &HBEEF0019
        Beef001A = &HBEEF001A
        Beef001D = &HBEEF001D
        Beef001E = &HBEEF001E
        Beef0021 = &HBEEF0021
        Beef0025 = &HBEEF0025
        Beef0026 = &HBEEF0026
        Beef0029 = &HBEEF0029
        ''' <summary>
        ''' Declared out of numeric order after Beef0029, so declaration order is not numeric order.
        ''' </summary>
        Beef001B = &HBEEF001B
    End Enum
End Namespace
