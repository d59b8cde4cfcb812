' Parses a file-system path component: a fixed header with a DOS timestamp, attributes and short
' name, then an optional long-name block whose offset is stored in the last two bytes.
' LongFileNameData reads that block and supplies the long name plus its accessed and created
' times. If the offset is zero or less, those three stay empty or default.
Imports System.IO
Imports ValteRix.Extensions

Namespace Shell
Public Class ItemPathComponent
    Private ReadOnly _rootFolder As ItemRootFolder
    Private _accessed As DateTime
    Private _attributes As FileAttributes
    Private _created As DateTime
    Private _lastModified As DateTime
    Private _longName As String = String.Empty
    Private _shortName As String = String.Empty
    Private _folderDirCbLabelExInfoFlags As Byte

    Public Sub New(rootFolder As ItemRootFolder)
        _rootFolder = rootFolder
    End Sub

    Public ReadOnly Property Accessed As DateTime
        Get
            Return _accessed
        End Get
    End Property

    Public ReadOnly Property Attributes As FileAttributes
        Get
            Return _attributes
        End Get
    End Property

    Public ReadOnly Property Created As DateTime
        Get
            Return _created
        End Get
    End Property

    Public ReadOnly Property LastModified As DateTime
        Get
            Return _lastModified
        End Get
    End Property

    Public ReadOnly Property LongName As String
        Get
            Return _longName
        End Get
    End Property

    Public ReadOnly Property ShortName As String
        Get
            Return _shortName
        End Get
    End Property

    Public Sub ReadFrom(data As Byte())
        Try
            Using reader = New BinaryReader(data.ToMemoryStream())
                ' Byte 0 is the item type, so reading starts at byte 1.
                reader.BaseStream.Seek(1, SeekOrigin.Begin)

                _folderDirCbLabelExInfoFlags = reader.ReadByte()

                ' These four bytes are skipped without being interpreted.
                reader.Skip(&H4)

                ' A 32-bit DOS date and time, converted by DateConverter.
                _lastModified = DateConverter.FromWinDos(reader.ReadUInt32())
                _attributes = CType(reader.ReadInt16(), FileAttributes)
                _shortName = reader.ReadNullTerminatedAnsiString(65001)

                ' The final two bytes hold the offset of the long-name block, measured from the
                ' start of the data.
                reader.BaseStream.Seek(-2, SeekOrigin.End)

                Dim longFileNameDataOffset As Int32 = reader.ReadInt16()

                If (longFileNameDataOffset <= 0) Then
                    Exit Sub
                End If

                ' LongFileNameData is given the offset and reads from the same stream.
                Dim fileNameData = New LongFileNameData(longFileNameDataOffset)
                fileNameData.ReadFrom(reader)

                _longName = fileNameData.Name
                _accessed = fileNameData.Accessed
                _created = fileNameData.Created
            End Using
        Catch e As ArgumentOutOfRangeException
            ' Malformed path component
        Catch
            ' An ArgumentOutOfRangeException from malformed data is swallowed, keeping the fields
            ' read before it; other exceptions are passed on.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Rounds p up to a multiple of n: for p=13, n=4, 13 Mod 4 = 1, then (4-1) Mod 4 = 3, giving
    ''' 16; for p=12 the result stays 12.
    ''' </summary>
    Private Function AlignToMultipleOf(p As Int64, n As Int32) As Int64
        Return p + (n - p Mod n) Mod n
    End Function
End Class
End Namespace
