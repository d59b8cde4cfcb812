' Parses a network share item's data into a name, a network type and a description. These are read
' in that order as consecutive null-terminated strings decoded as code page 65001, UTF-8. The root
' folder is stored but not read here.
Imports System.IO
Imports ValteRix.Extensions

Namespace Shell
Public Class ItemNetworkShare
    Private ReadOnly _rootFolder As ItemRootFolder
    Private _description As String = String.Empty
    Private _name As String = String.Empty
    Private _networkType As String = String.Empty

    Public Sub New(rootFolder As ItemRootFolder)
        _rootFolder = rootFolder
    End Sub

    Public ReadOnly Property Description As String
        Get
            Return _description
        End Get
    End Property

    Public ReadOnly Property Name As String
        Get
            Return _name
        End Get
    End Property

    Public ReadOnly Property NetworkType As String
        Get
            Return _networkType
        End Get
    End Property

    Public Sub ReadFrom(data As Byte())
        Try
            Using reader = New BinaryReader(data.ToMemoryStream())
                ' The strings begin after the first three bytes of the data.
                reader.BaseStream.Seek(3, SeekOrigin.Begin)

                Me._name = reader.ReadNullTerminatedAnsiString(65001)
                Me._networkType = reader.ReadNullTerminatedAnsiString(65001)
                Me._description = reader.ReadNullTerminatedAnsiString(65001)
            End Using
        Catch
            ' Exceptions from short or unterminated data are passed on to the caller.
            Throw
        End Try
    End Sub
End Class
End Namespace
