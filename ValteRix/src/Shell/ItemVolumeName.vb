' Decodes a volume name shell item. After skipping the first byte, it reads a null-terminated
' string with code page 65001 and keeps all remaining bytes as Data.
Imports System.IO
Imports System.Runtime.CompilerServices
Imports ValteRix.Extensions

Namespace Shell
  Public Class ItemVolumeName

#Region "Private Fields"

    Private ReadOnly _rootFolder As ItemRootFolder

    Private _name As String = String.Empty
    Private _data As Byte()

#End Region

#Region "Constructors"

    Public Sub New(ByVal rootFolder As ItemRootFolder)
      Me._rootFolder = rootFolder
    End Sub

#End Region

#Region "Public Properties"

    Public ReadOnly Property Name As String
      Get
        Return Me._name
      End Get
    End Property

    Public ReadOnly Property Data As Byte()
      Get
        Return Me._data
      End Get
    End Property

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Exceptions are rethrown, so unlike ItemUri a short array reaches the caller.
    ''' RootMyComputer's GetVolumeNameItem then absorbs it.
    ''' </summary>
    Public Sub ReadFrom(ByVal data As Byte())
      Try
        Using reader As BinaryReader = New BinaryReader(data.ToMemoryStream())
          reader.BaseStream.Seek(1, SeekOrigin.Begin)
          Me._name = reader.ReadNullTerminatedAnsiString(65001)
          Me._data = reader.ReadToEnd()
        End Using
      Catch ex As Exception
        Throw
      End Try
    End Sub

#End Region

  End Class
End Namespace
