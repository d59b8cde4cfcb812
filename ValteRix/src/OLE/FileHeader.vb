Imports System.IO
Imports ValteRix.Extensions

Namespace OLE

    ''' <summary>
    ''' The 512-byte header at the start of a compound file ([MS-CFB] 2.2).
    ''' </summary>
    Public Class FileHeader

        ''' <summary>
        ''' The 8-byte signature, D0 CF 11 E0 A1 B1 1A E1 for a valid file.
        ''' </summary>
        Public ReadOnly Property Signature As Byte()
        Public ReadOnly Property Clsid As Guid
        Public ReadOnly Property MinorVersion As UShort
        Public ReadOnly Property MajorVersion As UShort

        ''' <summary>
        ''' The byte order mark: -2 (bytes FE FF) for little-endian.
        ''' </summary>
        Public ReadOnly Property ByteOrder As Short

        ''' <summary>
        ''' The sector shift: a sector holds 2^SectorSize bytes.
        ''' </summary>
        Public ReadOnly Property SectorSize As UShort

        ''' <summary>
        ''' The mini sector shift: a mini sector holds 2^MiniFATSectorSize bytes.
        ''' </summary>
        Public ReadOnly Property MiniFATSectorSize As UShort
        Public ReadOnly Property NumFATSectors As Integer
        Public Property FirstDirectorySectorID As Integer

        ''' <summary>
        ''' The mini stream cutoff: streams shorter than this live in the mini stream.
        ''' </summary>
        Public ReadOnly Property MinimumStandardStreamSize As Integer
        Public ReadOnly Property MiniFATSectorID As Integer
        Public ReadOnly Property NumMiniFATSectors As Integer
        Public ReadOnly Property FirstDifatSectorID As Integer
        Public ReadOnly Property NumDifatSectors As Integer

        ''' <summary>
        ''' The first 109 FAT sector IDs (the DIFAT entries kept in the header).
        ''' </summary>
        Public ReadOnly Property FATSectorIds As Integer()

        ''' <summary>
        ''' Reads the header from the stream's current position. The stream stays open.
        ''' </summary>
        Public Sub Load(ByVal stream As Stream)

            Dim reader As New BinaryReader(stream)
            _Signature = reader.ReadBytes(8)
            _Clsid = New Guid(reader.ReadBytes(16))
            _MinorVersion = reader.ReadUInt16()
            _MajorVersion = reader.ReadUInt16()
            _ByteOrder = reader.ReadInt16()
            _SectorSize = reader.ReadUInt16()
            _MiniFATSectorSize = reader.ReadUInt16()
            'Reserved (6 bytes) and the number of directory sectors (4 bytes):
            reader.Skip(10)
            _NumFATSectors = reader.ReadInt32()
            Me.FirstDirectorySectorID = reader.ReadInt32()
            'Transaction signature:
            reader.Skip(4)
            _MinimumStandardStreamSize = reader.ReadInt32()
            _MiniFATSectorID = reader.ReadInt32()
            _NumMiniFATSectors = reader.ReadInt32()
            _FirstDifatSectorID = reader.ReadInt32()
            _NumDifatSectors = reader.ReadInt32()
            _FATSectorIds = New Integer(108) {}
            For i As Integer = 0 To 108
                _FATSectorIds(i) = reader.ReadInt32()
            Next

        End Sub

    End Class

End Namespace
