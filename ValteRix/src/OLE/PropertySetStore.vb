' Parses a property set stream: a 28-byte header, a table of one or two format-id/offset pairs,
' then each referenced section through PropertySet. Every ReadFrom overload ends in the
' BinaryReader one, which rewinds to byte zero so that section offsets are measured from the start
' of the stream. Parsed sets are appended to PropertySets, so reading twice into one instance
' accumulates them.
Imports System
Imports System.Collections.Generic
Imports System.Globalization
Imports System.IO
Imports ValteRix.Extensions

Namespace OLE
''' <summary>
''' Хранилище свойств. Представляет два объекта хранилища и одно или более хранилища свойств.
''' </summary>
Public Class PropertySetStore
    Implements IBinaryReadable
#Region "Fields"
    Private _CLSID As Guid = Guid.Empty
    Private _minorVersion As Byte
    Private _majorVersion As Byte
    ''' <summary>
    ''' Filled by DoReadFrom in table order and never cleared.
    ''' </summary>
    Private ReadOnly _propertySets As List(Of PropertySet) = New List(Of PropertySet)()
    Private _systemIdentifier As Short
    Private _version As Short
#End Region
#Region "Public Properties"
    Public ReadOnly Property MajorVersion As Byte
        Get
            Return _majorVersion
        End Get
    End Property

    Public ReadOnly Property MinorVersion As Byte
        Get
            Return _minorVersion
        End Get
    End Property
    Public ReadOnly Property PropertySets As List(Of PropertySet)
        Get
            Return Me._propertySets
        End Get
    End Property

    Public ReadOnly Property SystemIdentifier As Short
        Get
            Return _systemIdentifier
        End Get
    End Property

    Public ReadOnly Property CLSID As Guid
        Get
            Return Me._CLSID
        End Get
    End Property

    Public ReadOnly Property Version As Short
        Get
            Return _version
        End Get
    End Property
#End Region

#Region "Public Methods"
    Public Sub ReadFrom(ByVal buffer As Byte())
        If (buffer.IsNullOrEmpty()) Then
            Throw New ArgumentNullException(StringDecoder.qz(-1185121473))
        End If

        ' Wraps the bytes in a memory stream; disposing the reader also releases it.
        Using reader As BinaryReader = New BinaryReader(buffer.ToMemoryStream())
            ReadFrom(reader)
        End Using
    End Sub

    Public Sub ReadFrom(ByVal reader As BinaryReader) Implements IBinaryReadable.ReadFrom
        If (reader Is Nothing) Then
            Throw New ArgumentNullException(StringDecoder.qz(-1185121494))
        End If

        reader.BaseStream.Seek(0, SeekOrigin.Begin)
        DoReadFrom(reader)
    End Sub

    Public Sub ReadFrom(ByVal stream As Stream)
        If (stream Is Nothing) Then
            Throw New ArgumentNullException(StringDecoder.qz(-1185121499))
        End If

        ' The Using block disposes the reader, which also closes the caller's stream once parsing
        ' ends.
        stream.Seek(0, SeekOrigin.Begin)

        Using reader As BinaryReader = New BinaryReader(stream)
            ReadFrom(reader)
        End Using
    End Sub
#End Region
#Region "Internal"
#Region "Private Methods"
    Private Sub DoReadFrom(ByVal reader As BinaryReader)
        Dim byteOrderMark As Short = reader.ReadInt16()

        ' -2 as a little-endian Int16 is the bytes FE FF, the byte order mark the format requires.
        If (byteOrderMark <> -2) Then
            Throw New InvalidPropertySetExeception(String.Format(CultureInfo.CurrentCulture, StringDecoder.qz(-1185121456), byteOrderMark))
        End If

        Me._version = reader.ReadInt16()

        ' Only format versions 0 and 1 are accepted.
        If ((Me._version <> 0) _
                    AndAlso (Me._version <> 1)) Then
            Throw New InvalidPropertySetExeception(String.Format(CultureInfo.CurrentCulture, StringDecoder.qz(-1185121377), Me._version))
        End If

        Me._majorVersion = reader.ReadByte()
        Me._minorVersion = reader.ReadByte()
        Me._systemIdentifier = reader.ReadInt16()
        ' The header is 2+2+1+1+2+16 = 24 bytes up to here; the set count follows at offset 24.
        Me._CLSID = New Guid(reader.ReadBytes(16))
        Dim propertyEntries As List(Of PropertySetEntry) = New List(Of PropertySetEntry)()
        Dim numberOfSets As Integer = reader.ReadInt32()

        ' Any count other than one or two, including zero, is rejected.
        If ((numberOfSets <> 1) _
                    AndAlso (numberOfSets <> 2)) Then
            Throw New InvalidPropertySetExeception(StringDecoder.qz(-1185121330))
        End If

        ' Create Storage Objects
        For i As Integer = 0 To numberOfSets - 1
            Dim setEntry As PropertySetEntry = New PropertySetEntry()
            setEntry.FMTID = New Guid(reader.ReadBytes(16))
            setEntry.Offset = reader.ReadInt32()
            propertyEntries.Add(setEntry)
        Next i

        ' Offsets are collected first because each PropertySet seeks away from the table when it
        ' loads.
        For Each item As PropertySetEntry In propertyEntries
            Dim loadedSet As PropertySet = New PropertySet(item.FMTID, item.Offset)
            loadedSet.ReadFrom(reader)
            Me._propertySets.Add(loadedSet)
        Next item
    End Sub
#End Region
#End Region
End Class
End Namespace
