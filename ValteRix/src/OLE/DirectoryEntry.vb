' Parses one fixed 128-byte directory record of a compound file and exposes its fields read-only.
' Read must be called first: it fills every field in file order from the current stream position,
' and until then the constructor's defaults stand. The entry name is not stored as text. Name
' decodes the raw UTF-16 bytes on every access, and IsPropertySet and GetPropertySetName build on
' Name to detect and strip the property-set prefix character.
Imports System
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports ValteRix.Extensions

Namespace OLE
''' <summary>
''' Запись в каталоге
''' </summary>
Public Class DirectoryEntry
    Implements IDirectoryEntry

    ''' <summary>
    ''' Character code 5; IsPropertySet treats any name that starts with it as a property set.
    ''' </summary>
    Private ReadOnly _propertySetNamePrefix As String
    Private _childID As Integer
    Private _CLSID As Guid
    Private _color As DEColor
    Private _dateCreated As DateTime
    Private _dateModified As DateTime
    ''' <summary>
    ''' Raw 64-byte name field as read from the record; Name decodes it on demand instead of caching
    ''' text.
    ''' </summary>
    Private _nameBytes As Byte()
    Private _leftSiblingID As Integer
    Private ReadOnly _name As String
    ''' <summary>
    ''' Byte length of the name as stored in the record, terminator included; GetEntryName uses it
    ''' to cut the decoded text.
    ''' </summary>
    Private _nameLength As Short
    Private _rightSiblingID As Integer
    Private _sectorID As Integer
    Private _state As Integer
    Private _type As STGType
    Private _streamLength As Long

#Region "Constructors"
    Public Sub New()
        Me._propertySetNamePrefix = Convert.ToChar(5)
        ' -1 is the same value Read assigns to the links of an invalid entry.
        Me._childID = -1
        Me._color = DEColor.Black
        Me._leftSiblingID = -1
        Me._name = String.Empty
        Me._rightSiblingID = -1
        Me._sectorID = -2
        Me._type = STGType.Invalid
    End Sub
#End Region
#Region "Public Properties"
    Public ReadOnly Property ChildID As Integer Implements IDirectoryEntry.ChildID
        Get
            Return _childID
        End Get
    End Property

    Public ReadOnly Property CLSID As Guid Implements IDirectoryEntry.CLSID
        Get
            Return _CLSID
        End Get
    End Property

    Public ReadOnly Property ColorFlag As DEColor Implements IDirectoryEntry.ColorFlag
        Get
            Return _color
        End Get
    End Property

    Public ReadOnly Property DateCreated As Date Implements IDirectoryEntry.DateCreated
        Get
            Return _dateCreated
        End Get
    End Property

    Public ReadOnly Property DateModified As Date Implements IDirectoryEntry.DateModified
        Get
            Return _dateModified
        End Get
    End Property

    Public ReadOnly Property IsPropertySet As Boolean Implements IDirectoryEntry.IsPropertySet
        Get
            ' Ordinal comparison, so the control character is matched by its code and not by
            ' culture rules.
            Return Name.StartsWith(Me._propertySetNamePrefix, StringComparison.Ordinal)
        End Get
    End Property

    Public ReadOnly Property LeftSiblingID As Integer Implements IDirectoryEntry.LeftSiblingID
        Get
            Return _leftSiblingID
        End Get
    End Property

    Public ReadOnly Property Name As String Implements IDirectoryEntry.Name
        Get
            Return GetEntryName()
        End Get
    End Property

    Public ReadOnly Property RightSiblingID As Integer Implements IDirectoryEntry.RightSiblingID
        Get
            Return _rightSiblingID
        End Get
    End Property

    Public ReadOnly Property SectorID As Integer Implements IDirectoryEntry.SectorID
        Get
            Return _sectorID
        End Get
    End Property

    Public ReadOnly Property State As Integer Implements IDirectoryEntry.State
        Get
            Return _state
        End Get
    End Property

    Public ReadOnly Property StreamLength As Long Implements IDirectoryEntry.StreamLength
        Get
            Return _streamLength
        End Get
    End Property

    Public ReadOnly Property Type As STGType
        Get
            Return _type
        End Get
    End Property
#End Region
#Region "Public Methods"

    Public Sub Read(ByVal stream As Stream) Implements IDirectoryEntry.Read
        ' The reader is never disposed, so the caller's stream stays open and is left right after
        ' the 128-byte record (64+2+1+1+4*3+16+4+8+8+4+8).
        Dim reader As BinaryReader = New BinaryReader(stream)
        _nameBytes = reader.ReadBytes(64)
        _nameLength = reader.ReadInt16()
        _type = CType(reader.ReadByte(), STGType)
        _color = CType(reader.ReadByte(), DEColor)
        _leftSiblingID = reader.ReadInt32()
        _rightSiblingID = reader.ReadInt32()
        _childID = reader.ReadInt32()
        'Дерево для SAT строится иначе, левый/правый сиблинги не важны
        'Если объект пустой, это важно чтобы объект был в одном дереве
        If (Me._type = STGType.Invalid) Then
            _leftSiblingID = -1
            _rightSiblingID = -1
            _childID = -1
        End If

        ' CLSID, state, timestamps, start sector and size are still read for invalid entries, so
        ' the stream always advances by the full record.
        _CLSID = New Guid(reader.ReadBytes(16))
        _state = reader.ReadInt32()
        _dateCreated = DateConverter.FromFiletime(reader.ReadInt64())
        _dateModified = DateConverter.FromFiletime(reader.ReadInt64())
        _sectorID = reader.ReadInt32()
        _streamLength = reader.ReadInt64()
    End Sub

    Public Function GetPropertySetName() As String Implements IDirectoryEntry.GetPropertySetName
        If IsPropertySet Then
            ' Drops only the prefix character: char 5 followed by SummaryInformation yields
            ' SummaryInformation.
            Return Name.Substring(1)
        Else
            Return String.Empty
        End If
    End Function

    Public Overrides Function ToString() As String
        Dim stringFormat As String = StringDecoder.qz(-1185121947)
        Dim typeString As String

        If Me.Type = STGType.Stream Then
            typeString = StringDecoder.qz(-1185121868)
        Else
            typeString = StringDecoder.qz(-1185121914)
        End If

        ' The type label depends only on whether the entry is a Stream; every other type shares
        ' one label.
        Return String.Format(CultureInfo.CurrentCulture, stringFormat, typeString, Name, SectorID)
    End Function
#End Region
#Region "Internal"

    ''' <summary>
    ''' Returns the field itself, so a caller that changes the array also changes what Name returns.
    ''' </summary>
    Public Function GetNameBytes() As Byte()
        Return Me._nameBytes
    End Function

    Private Function GetEntryName() As String
        Dim result As String
        Try
            If _nameBytes.IsNullOrEmpty() Then
                result = String.Empty
            ElseIf ((Me._nameLength < 4) _
                        OrElse (Me._nameLength > 64)) Then
                ' Length outside 4..64 is not trusted: all 64 bytes are decoded and the trailing
                ' NUL padding is dropped.
                result = Encoding.Unicode.GetString(_nameBytes).TrimEnd(ChrW(0))
            Else
                ' Length counts bytes including the two-byte terminator, so 22 for a ten-character
                ' name gives (22-1)\2 = 10 characters kept.
                result = Encoding.Unicode.GetString(_nameBytes).Remove((Me._nameLength - 1) \ 2)
            End If
        Catch
            ' Any decode or Remove failure, for example a name buffer cut short by the end of the
            ' stream so that the cut index exceeds the text, yields an empty name instead of an
            ' exception.
            result = String.Empty
        End Try

        Return result
    End Function
#End Region
End Class
End Namespace
