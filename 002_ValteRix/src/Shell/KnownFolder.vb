Imports System.Collections.Generic
Imports System.Reflection
Imports ValteRix.Attributes

Namespace Shell
  ''' <summary>
  ''' Represents a list of well-known folder guids.
  ''' </summary>
  Public NotInheritable Class KnownFolder

#Region "Private Fields"

    Private Shared ReadOnly _folders As Dictionary(Of Guid, String)

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Builds the map from every public shared Guid field. Each field must carry a
    ''' DisplayNameAttribute, and no two may share a Guid, or the type initializer throws.
    ''' </summary>
    Shared Sub New()
      KnownFolder._folders = New Dictionary(Of Guid, String)()
      For Each fieldInfo As FieldInfo In GetType(KnownFolder).GetFields(BindingFlags.Public Or BindingFlags.Static)
        If fieldInfo.FieldType Is GetType(Guid) Then
          Dim folderId As Guid = CType(fieldInfo.GetValue(Nothing), Guid)
          Dim displayNameAttribute As DisplayNameAttribute = CType(fieldInfo.GetCustomAttribute(GetType(DisplayNameAttribute)), DisplayNameAttribute)
          KnownFolder._folders.Add(folderId, displayNameAttribute.Name)
        End If
      Next
    End Sub

#End Region

#Region "Public Fields"

    ''' <summary>
    ''' Returns the shared dictionary itself, so any change made through it affects every later
    ''' lookup.
    ''' </summary>
    Public Shared ReadOnly Property Folders As Dictionary(Of Guid, String)
      Get
        Return KnownFolder._folders
      End Get
    End Property

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Unknown ids are not an error; they yield the Guid formatted into a fixed template.
    ''' </summary>
    Public Shared Function GetDisplayName(ByVal folderId As Guid) As String
      Dim text As String = String.Empty
      If Not KnownFolder._folders.TryGetValue(folderId, text) Then
        Return String.Format(StringDecoder.qz(-1185108701), folderId)
      End If
      Return text
    End Function

#End Region

  End Class
End Namespace
