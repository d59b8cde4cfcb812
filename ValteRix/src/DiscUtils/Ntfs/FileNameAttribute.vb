Imports System.IO
Imports System.Text

Namespace DiscUtils.Ntfs
''' <summary>
''' A $FILE_NAME attribute: a name of the file in its parent directory, with the times, sizes and
''' flags recorded beside that name.
''' </summary>
Public NotInheritable Class FileNameAttribute
    Inherits GenericAttribute

    Public Sub New(record As AttributeRecord)
        MyBase.New(record)
        Dim data() As Byte = Utilities.ReadAll(Me.Content)
        ParentDirectory = Utilities.ToUInt64LittleEndian(data, &H0)
        CreationTime = Utilities.ReadDateTime(data, &H8)
        ModificationTime = Utilities.ReadDateTime(data, &H10)
        MftChangedTime = Utilities.ReadDateTime(data, &H18)
        LastAccessTime = Utilities.ReadDateTime(data, &H20)
        AllocatedSize = Utilities.ToInt64LittleEndian(data, &H28)
        RealSize = Utilities.ToInt64LittleEndian(data, &H30)
        Flags = CType(Utilities.ToUInt32LittleEndian(data, &H38), FileAttributes)
        [Namespace] = CType(data(&H41), FileNameNamespace)
        Name = Encoding.Unicode.GetString(data, &H42, data(&H40) * 2)
    End Sub

    ''' <summary>
    ''' The parent directory's file reference: MFT record number in the low 48 bits, sequence
    ''' number in the high 16.
    ''' </summary>
    Public ReadOnly Property ParentDirectory As UInt64

    Public ReadOnly Property CreationTime As Date

    Public ReadOnly Property ModificationTime As Date

    Public ReadOnly Property MftChangedTime As Date

    Public ReadOnly Property LastAccessTime As Date

    Public ReadOnly Property AllocatedSize As Long

    Public ReadOnly Property RealSize As Long

    Public ReadOnly Property Flags As FileAttributes

    Public ReadOnly Property [Namespace] As FileNameNamespace

    Public ReadOnly Property Name As String
End Class
End Namespace
