Imports System.Runtime.InteropServices

''' <summary>
''' The enumerations and structure that the COM declarations in ShellInterfaces.vb take, with the
''' Windows values.
''' </summary>
Partial Friend NotInheritable Class ShellNative
    ''' <summary>
    ''' SIGDN: the form of name that GetDisplayName returns.
    ''' </summary>
    Friend Enum DisplayNameFormat As UInteger
        NormalDisplay = &H0UI
        ParentRelativeParsing = &H80018001UI
        DesktopAbsoluteParsing = &H80028000UI
        ParentRelativeEditing = &H80031001UI
        DesktopAbsoluteEditing = &H8004C000UI
        FileSysPath = &H80058000UI
        Url = &H80068000UI
        ParentRelativeForAddressBar = &H8007C001UI
        ParentRelative = &H80080001UI
        ParentRelativeForUI = &H80094001UI
    End Enum

    ''' <summary>
    ''' SFGAO: item attribute flags.
    ''' </summary>
    <Flags()>
    Friend Enum AttributeMask As UInteger
        CanCopy = &H1UI
        CanMove = &H2UI
        CanLink = &H4UI
        Storage = &H8UI
        CanRename = &H10UI
        CanDelete = &H20UI
        HasPropSheet = &H40UI
        DropTarget = &H100UI
        Encrypted = &H2000UI
        IsSlow = &H4000UI
        Ghosted = &H8000UI
        Link = &H10000UI
        Share = &H20000UI
        [ReadOnly] = &H40000UI
        Hidden = &H80000UI
        FileSysAncestor = &H10000000UI
        Folder = &H20000000UI
        FileSystem = &H40000000UI
        HasSubfolder = &H80000000UI
    End Enum

    ''' <summary>
    ''' CSIDL: the special folder an item stands for.
    ''' </summary>
    Friend Enum ItemIdentifier
        Desktop = &H0
        Internet = &H1
        Programs = &H2
        Controls = &H3
        Printers = &H4
        Personal = &H5
        Favorites = &H6
        Startup = &H7
        Recent = &H8
        SendTo = &H9
        BitBucket = &HA
        StartMenu = &HB
        Drives = &H11
        Network = &H12
    End Enum

    ''' <summary>
    ''' SHCIDS: how two item IDs are compared.
    ''' </summary>
    Friend Enum ItemCompareMode As UInteger
        ColumnMask = &HFFFFUI
        CanonicalOnly = &H10000000UI
        AllFields = &H80000000UI
        BitMask = &HFFFF0000UI
    End Enum

    ''' <summary>
    ''' PROPERTYKEY: a property set format id and a property id.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Friend Structure PropertyKeyRef
        Friend FormatId As Guid
        Friend PropertyId As UInteger
    End Structure
End Class

''' <summary>
''' HRESULT values returned by the PreserveSig COM members.
''' </summary>
Friend Enum ComResult As Int32
    Ok = &H0
    [False] = &H1
    NotImplemented = &H80004001
    NoInterface = &H80004002
    Pointer = &H80004003
    Abort = &H80004004
    Fail = &H80004005
    AccessDenied = &H80070005
    OutOfMemory = &H8007000E
    InvalidArgument = &H80070057
End Enum

''' <summary>
''' SICHINTF: how IShellItem.Compare compares two items.
''' </summary>
Friend Enum CompareFlags As UInteger
    Display = &H0UI
    Canonical = &H10000000UI
    TestFileSysPathIfNotEqual = &H20000000UI
    AllFields = &H80000000UI
End Enum
