Imports System.IO

Namespace DiscUtils.Ntfs
''' <summary>
''' A $STANDARD_INFORMATION attribute: the file's four times and its attributes.
''' </summary>
Public NotInheritable Class StandardInformationAttribute
    Inherits GenericAttribute

    Public Sub New(record As AttributeRecord)
        MyBase.New(record)
        ' The resident value holds the four times at 0, 8, &H10 and &H18, then the 32-bit
        ' attribute word at &H20. The value must therefore span at least &H24 bytes.
        Dim data() As Byte = Utilities.ReadAll(Me.Content)
        CreationTime = Utilities.ReadDateTime(data, &H0)
        ModificationTime = Utilities.ReadDateTime(data, &H8)
        MftChangedTime = Utilities.ReadDateTime(data, &H10)
        LastAccessTime = Utilities.ReadDateTime(data, &H18)
        ' CType does not check the value, so bits that FileAttributes does not name are kept as
        ' they are.
        FileAttributes = CType(Utilities.ToUInt32LittleEndian(data, &H20), FileAttributes)
    End Sub

    Public ReadOnly Property CreationTime As Date

    Public ReadOnly Property ModificationTime As Date

    Public ReadOnly Property MftChangedTime As Date

    Public ReadOnly Property LastAccessTime As Date

    Public ReadOnly Property FileAttributes As FileAttributes
End Class
End Namespace
