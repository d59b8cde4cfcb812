' Parses a long-file-name block that starts at a known position inside a stream: version, type,
' two timestamps, a flag and a Unicode name. The start position is fixed in the constructor so the
' block can be read through IBinaryReadable, whose ReadFrom takes only a reader. Reading seeks to
' absolute positions, so the reader's earlier position is lost and callers must not rely on it.
Imports System.IO
Imports System.Runtime.CompilerServices
Imports ValteRix.Extensions

Namespace Shell
  Public Class LongFileNameData
    Implements IBinaryReadable

#Region "Private Fields"

    ''' <summary>
    ''' Absolute stream position of the block's version field, used for the initial seek and for
    ''' every name seek.
    ''' </summary>
    Private ReadOnly _offset As Long
    Private _accessed As DateTime
    Private _created As DateTime
    Private _flag As Int32
    Private _name As String = String.Empty
    Private _type As Int32
    Private _version As Int32

#End Region

#Region "Constructors"

    Public Sub New(ByVal offset As Long)
      Me._offset = offset
    End Sub

#End Region

#Region "Public Properties"

    Public ReadOnly Property Accessed As DateTime
      Get
        Return Me._accessed
      End Get
    End Property

    Public ReadOnly Property Created As DateTime
      Get
        Return Me._created
      End Get
    End Property

    Public ReadOnly Property Flag As Int32
      Get
        Return Me._flag
      End Get
    End Property

    Public ReadOnly Property Name As String
      Get
        Return Me._name
      End Get
    End Property

    Public ReadOnly Property Type As Int32
      Get
        Return Me._type
      End Get
    End Property

    Public ReadOnly Property Version As Int32
      Get
        Return Me._version
      End Get
    End Property

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Forwards to the private overload with the offset stored at construction.
    ''' </summary>
    Public Sub ReadFrom(ByVal reader As BinaryReader) Implements IBinaryReadable.ReadFrom
      Me.ReadFrom(reader, Me._offset)
    End Sub

    ''' <summary>
    ''' The name and both timestamps are left out of this text.
    ''' </summary>
    Public Overrides Function ToString() As String
      Return String.Format("Version: {0}, Type: {1}, Flag: {2}", Me.Version, Me.Type, Me.Flag)
    End Function

#End Region

#Region "Private Overloaded Methods"

    ''' <summary>
    ''' A null reader throws ArgumentNullException. The offset must leave at least 18 bytes to the
    ''' end of the stream, though the fixed fields through the flag span 16. Example: a 100-byte
    ''' stream accepts offsets 0 through 82. Int16 values are widened into Int32 fields, so negative
    ''' values keep their sign.
    ''' </summary>
    Private Sub ReadFrom(ByVal reader As BinaryReader, ByVal offset As Long)
      If reader Is Nothing Then
        Throw New ArgumentNullException(StringDecoder.qz(-1185108600))
      End If
      If offset < 0 OrElse offset > reader.BaseStream.Length - 18 Then
        Throw New ArgumentOutOfRangeException(StringDecoder.qz(-1185108605))
      End If
      Try
        reader.BaseStream.Seek(offset, SeekOrigin.Begin)
        Me._version = reader.ReadInt16()
        Me._type = reader.ReadInt16()
        ' Two bytes between the type and the creation time are read and discarded.
        reader.ReadInt16()
        ' Each timestamp is a 32-bit value handed to DateConverter.FromWinDos. Creation time comes
        ' before access time.
        Me._created = DateConverter.FromWinDos(reader.ReadUInt32())
        Me._accessed = DateConverter.FromWinDos(reader.ReadUInt32())
        Me._flag = reader.ReadInt16()
        ' The name starts at a version-dependent distance from the version field at offset: 18 for version 3,
        ' 36 for 7, 40 for 8, and 44 for 9. Any other version reads the name right after the flag,
        ' at offset + 16.
        Select Case Me._version
          Case 3
            reader.BaseStream.Seek(offset + 18L, SeekOrigin.Begin)

          Case 7
            reader.BaseStream.Seek(offset + 36L, SeekOrigin.Begin)

          Case 8
            reader.BaseStream.Seek(offset + 40L, SeekOrigin.Begin)

          Case 9
            reader.BaseStream.Seek(offset + 44L, SeekOrigin.Begin)

        End Select
        ' Reads up to the terminator. Errors such as running off the end are rethrown to the
        ' caller.
        Me._name = reader.ReadNullTerminatedUnicodeString()
      Catch
        Throw
      End Try
    End Sub

#End Region

  End Class
End Namespace
