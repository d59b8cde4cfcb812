' Decodes one property set section: a length, a count, a table of identifier/offset pairs, then
' typed values at those offsets. ReadFrom seeks to the section's absolute position and reads the
' whole table first. It then visits each entry, seeking to position plus offset, so values are not
' read in sequence. Each value is decoded by its variant type into a PropertyValue. The code page
' and locale entries go into fields instead of the dictionary, and the code page in effect at that
' moment controls how later ANSI strings decode. EnsureAvailable checks counts read from the data
' against the bytes left in the stream.
Imports System
Imports System.Collections.Generic
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports ValteRix.Extensions
Imports ValteRix.Shell

Namespace OLE
''' <summary>
''' Набор эемнтов данных. Каждый набор содержит информацию о скомпонованной структуре элементов данных и их типами
''' </summary>
Public Class PropertySet
    Implements IBinaryReadable
#Region "Fields"
    ''' <summary>
    ''' Absolute stream offset of the section; every property offset is added to it.
    ''' </summary>
    Private ReadOnly _position As Integer
    ''' <summary>
    ''' Keyed by property id, so enumeration runs in ascending id order whatever the table order.
    ''' </summary>
    Private ReadOnly _properties As SortedDictionary(Of Integer, PropertyValue) = New SortedDictionary(Of Integer, PropertyValue)()
    ''' <summary>
    ''' Defaults used until the section supplies its own code page and locale entries.
    ''' </summary>
    Private _codepage As Integer = Encoding.Default.CodePage
    Private _fmtId As Guid = Guid.Empty
    Private _lcid As Integer = Globalization.CultureInfo.CurrentCulture.LCID
    Private _propertySetLength As Integer
#End Region
#Region "Constructor"
    Public Sub New(ByVal fmtId As Guid, ByVal offset As Integer)
        Me._fmtId = fmtId
        Me._position = offset
    End Sub
#End Region

#Region "Public Properties"
    Public ReadOnly Property CodePage As Integer
        Get
            Return _codepage
        End Get
    End Property

    Public ReadOnly Property DisplayName As String
        Get
            Return GuidMap.GetDisplayName(FMTID)
        End Get
    End Property

    Public ReadOnly Property FMTID As Guid
        Get
            Return _fmtId
        End Get
    End Property

    Public ReadOnly Property LCID As Integer
        Get
            Return _lcid
        End Get
    End Property

    Public ReadOnly Property Length As Integer
        Get
            Return _propertySetLength
        End Get
    End Property

    Public ReadOnly Property Offset As Integer
        Get
            Return _position
        End Get
    End Property
    Public ReadOnly Property Properties As SortedDictionary(Of Integer, PropertyValue)
        Get
            Return Me._properties
        End Get
    End Property
#End Region
#Region "Public Methods"
    Public Sub ReadFrom(ByVal reader As BinaryReader) Implements IBinaryReadable.ReadFrom
        If (reader Is Nothing) Then
            Throw New ArgumentException(StringDecoder.qz(-1185122053))
        End If

        DoReadFrom(reader)
    End Sub

    Public Overrides Function ToString() As String
        Dim stringFormat As String = StringDecoder.qz(-1185122073)
        Return String.Format(CultureInfo.CurrentCulture, stringFormat, Me._fmtId.ToString(), Me._properties.Count)
    End Function
#End Region
#Region "Internal"
#Region "Private Methods"
    Private Sub DoReadProperty(ByVal reader As BinaryReader, ByVal entry As PropertyEntry)
        ' Seeking for each entry makes the read independent of table order and of any padding
        ' between values.
        reader.BaseStream.Seek((_position + entry.Offset), SeekOrigin.Begin)

        Dim propValue As PropertyValue = New PropertyValue()
        propValue.Type = CType(reader.ReadInt32(), VarType)

        Select Case propValue.Type
            Case VarType.VT_NULL
                propValue.Data = Nothing
                Exit Select
            Case VarType.VT_I1
                propValue.Data = reader.ReadSByte()
                Exit Select
            Case VarType.VT_I2
                propValue.Data = reader.ReadInt16()
                Exit Select
            Case VarType.VT_I4, VarType.VT_INT
                propValue.Data = reader.ReadInt32()
                Exit Select
            Case VarType.VT_I8
                propValue.Data = reader.ReadInt64()
                Exit Select
            Case VarType.VT_R4
                propValue.Data = reader.ReadSingle()
                Exit Select
            Case VarType.VT_R8
                propValue.Data = reader.ReadDouble()
                Exit Select
            Case VarType.VT_BOOL
                ' NOTE: OLE boolean values are 2-bytes. VARIANT BOOL values are 2-bytes where TRUE = 0xFFFF and FALSE = 0x0000
                propValue.Data = (reader.ReadInt16() <> 0)
                Exit Select
            Case VarType.VT_UI1
                propValue.Data = reader.ReadByte()
                Exit Select
            Case VarType.VT_UI2
                propValue.Data = reader.ReadUInt16()
                Exit Select
            Case VarType.VT_UI4, VarType.VT_UINT
                propValue.Data = reader.ReadUInt32()
                Exit Select
            Case VarType.VT_UI8
                propValue.Data = reader.ReadUInt64()
                Exit Select
            Case VarType.VT_LPSTR
                ' Byte count, decoded with the current code page: a code page entry earlier in the
                ' table applies here, one listed later does not.
                Dim lengthLPSTR As Integer = reader.ReadInt32()
                EnsureAvailable(reader, lengthLPSTR, 1)
                Dim valueLPSTR As String = reader.ReadAnsiString(lengthLPSTR, CodePage)
                propValue.Data = valueLPSTR.TrimEnd(ChrW(&H0))
                Exit Select
            Case VarType.VT_LPWSTR
                Dim lengthLPWSTR As Integer = reader.ReadInt32()
                EnsureAvailable(reader, lengthLPWSTR, 2)
                ' This length counts characters, so the byte count passed on is twice the length.
                Dim valueLPWSTR As String = reader.ReadUnicodeString((lengthLPWSTR * 2))
                propValue.Data = valueLPWSTR.TrimEnd(ChrW(&H0))
                Exit Select
            Case VarType.VT_FILETIME
                propValue.Data = DateConverter.FromFiletime(reader.ReadInt64())
                Exit Select
            Case VarType.VT_BLOB
                Dim dataBlobLength As Integer = reader.ReadInt32()
                ' An empty or negative length leaves Data as Nothing.
                If (dataBlobLength > 0) Then
                    EnsureAvailable(reader, dataBlobLength, 1)
                    propValue.Data = reader.ReadBytes(dataBlobLength)
                End If

                Exit Select
            Case VarType.VT_CLSID
                propValue.Data = New Guid(reader.ReadBytes(16))
                Exit Select
            Case VarType.VtVecUnalignedLpstr
                Dim vecLength As Integer = reader.ReadInt32()
                ' Checks for at least four bytes per element, the size of each item's length
                ' prefix.
                EnsureAvailable(reader, vecLength, 4)
                Dim names(vecLength - 1) As String

                For i As Integer = 0 To vecLength - 1
                    Dim itemLength As Integer = reader.ReadInt32()
                    EnsureAvailable(reader, itemLength, 1)
                    Dim value As String = reader.ReadAnsiString(itemLength, CodePage)
                    names(i) = value.TrimEnd(Convert.ToChar(0))
                Next i

                propValue.Data = names
                Exit Select
            Case VarType.VtVecHeadingPair
                Dim vecLength As Integer = reader.ReadInt32()
                EnsureAvailable(reader, vecLength, 4)
                Dim heading(vecLength - 1) As Object

                For j As Integer = 0 To vecLength - 1
                    Dim type As VarType = CType(reader.ReadInt32(), VarType)

                    ' Elements of any other type leave their slot as Nothing.
                    If (type = VarType.VT_I4) Then
                        heading(j) = reader.ReadInt32()
                    ElseIf (type = VarType.VT_LPSTR) Then
                        Dim itemLength As Integer = reader.ReadInt32()
                        EnsureAvailable(reader, itemLength, 1)
                        Dim value As String = reader.ReadAnsiString(itemLength, CodePage)
                        ' Unlike the other string cases, these values keep their trailing NULs.
                        heading(j) = value
                    End If
                Next j

                propValue.Data = heading
                Exit Select
        End Select

        ' Runs after decoding, so the special ids also pass through the type switch first.
        Select Case entry.Id
            Case 1
                ' code page
                Me._codepage = CInt(propValue.Data) And &HFFFF
                Return
            ' Integer.MinValue is the id &H80000000.
            Case Integer.MinValue
                ' locale
                Me._lcid = CInt(propValue.Data)
                Return
        End Select

        ' Add throws if the table repeats an id; unhandled types arrive here with Data still
        ' Nothing.
        _properties.Add(entry.Id, propValue)
    End Sub

    Private Sub DoReadFrom(ByVal reader As BinaryReader)
        reader.BaseStream.Seek(_position, SeekOrigin.Begin)
        Dim entries As List(Of PropertyEntry) = New List(Of PropertyEntry)()

        ' The section length is only stored for the Length property; reading relies on the
        ' offsets.
        Me._propertySetLength = reader.ReadInt32()
        Dim propertyCount As Integer = reader.ReadInt32()
        ' Each table row is two Int32 values, 8 bytes per property; a count of 3 needs 24 bytes
        ' left.
        EnsureAvailable(reader, propertyCount, 8)

        For i As Integer = 0 To propertyCount - 1
            Dim entry As PropertyEntry = New PropertyEntry()
            entry.Id = reader.ReadInt32()
            entry.Offset = reader.ReadInt32()
            entries.Add(entry)
        Next i

        ' The table is read completely first because DoReadProperty seeks away from it.
        For Each entry As PropertyEntry In entries
            DoReadProperty(reader, entry)
        Next entry
    End Sub

    Private Shared Sub EnsureAvailable(ByVal reader As BinaryReader, ByVal count As Long, ByVal itemSize As Long)
        Dim remaining As Long = reader.BaseStream.Length - reader.BaseStream.Position
        ' Multiplied as Long, so large counts cannot overflow Int32 here.
        If (count * itemSize > remaining) Then
            Throw New EndOfStreamException()
        End If
    End Sub
#End Region
#End Region
End Class
End Namespace
