Namespace DiscUtils.Ntfs
''' <summary>
''' The type codes of NTFS attributes, as stored at the start of each attribute record.
''' </summary>
Public Enum AttributeType
    None = &H0
    StandardInformation = &H10
    AttributeList = &H20
    FileName = &H30
    ObjectId = &H40
    SecurityDescriptor = &H50
    VolumeName = &H60
    VolumeInformation = &H70
    Data = &H80
    IndexRoot = &H90
    IndexAllocation = &HA0
    Bitmap = &HB0
    ReparsePoint = &HC0
    ExtendedAttributesInformation = &HD0
    ExtendedAttributes = &HE0
    PropertySet = &HF0
    LoggedUtilityStream = &H100
End Enum

''' <summary>
''' The namespace a $FILE_NAME belongs to.
''' </summary>
Public Enum FileNameNamespace As Byte
    Posix = 0
    Win32 = 1
    Dos = 2
    Win32AndDos = 3
End Enum
End Namespace
