' Parses the raw bytes of a URI shell item into a flag, a code page, a URL and an optional
' fragment taken from trailing extra data. Until ReadFrom runs, the properties hold zero or empty
' strings. RootInternetExplorer creates one of these per Uri entry and joins Url and Fragment into
' its path.
Imports System.IO
Imports System.Runtime.CompilerServices
Imports ValteRix.Extensions

Namespace Shell
  ''' <summary>
  ''' Represents the Uniform Resource Identifier meta-data type item.
  ''' </summary>
  Public Class ItemUri

#Region "Private Fields"

    Private ReadOnly _rootFolder As ItemRootFolder

    Private _codePage As Int32
    Private _flag As Byte
    Private _fragment As String = String.Empty
    Private _url As String = String.Empty

#End Region

#Region "Constructors"

    Public Sub New(ByVal rootFolder As ItemRootFolder)
      Me._rootFolder = rootFolder
    End Sub

#End Region

#Region "Public Properties"

    Public ReadOnly Property CodePage As Int32
      Get
        Return Me._codePage
      End Get
    End Property

    Public ReadOnly Property Flag As Byte
      Get
        Return Me._flag
      End Get
    End Property

    Public ReadOnly Property Fragment As String
      Get
        Return Me._fragment
      End Get
    End Property

    Public ReadOnly Property Url As String
      Get
        Return Me._url
      End Get
    End Property

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' After skipping the first byte, the fields are read in a fixed order: a flag byte, a 4-byte
    ''' code page, then a null-terminated Unicode URL. Every exception is swallowed, so a truncated
    ''' array keeps whatever fields were set before the failure.
    ''' </summary>
    Public Sub ReadFrom(ByVal data As Byte())
      Try
        Using reader As BinaryReader = New BinaryReader(data.ToMemoryStream())
          reader.BaseStream.Seek(1, SeekOrigin.Begin)
          Me._flag = reader.ReadByte()
          Me._codePage = reader.ReadInt32()
          Me._url = reader.ReadNullTerminatedUnicodeString()
          ' The last two bytes of the item hold a signed offset of the trailing extra data. Zero or
          ' negative leaves Fragment empty.
          reader.BaseStream.Seek(-2, SeekOrigin.End)
          Dim extraDataOffset As Int16 = reader.ReadInt16()
          If extraDataOffset > 0 Then
            ' The positive offset goes to ExtraUriData, which reads through the same reader. Its
            ' Fragment replaces the empty default.
            Dim extraData As ExtraUriData = New ExtraUriData(extraDataOffset)
            extraData.ReadFrom(reader)
            Me._fragment = extraData.Fragment
          End If
        End Using
      Catch
      End Try
    End Sub

#End Region

  End Class
End Namespace
