' Builds an Internet Explorer shell item from an item ID list. Root folder entries are skipped,
' and each Uri entry is parsed by ItemUri, whose URL plus fragment becomes FullPath. DisplayName
' is a fixed string whatever the content. CodePage, Flag and FullPath only hold values after
' ProcessItemIdList has run.
Imports System.Collections.Generic

Namespace Shell
  Public Class RootInternetExplorer
    Implements IShellItem

#Region "Private Fields"

    Private ReadOnly _rootFolder As ItemRootFolder

    Private _codePage As Int32
    Private _flag As Byte
    Private _fullPath As String = String.Empty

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

    Public ReadOnly Property DisplayName As String Implements ValteRix.Shell.IShellItem.DisplayName
      Get
        Return "Internet Explorer"
      End Get
    End Property

    Public ReadOnly Property Flag As Byte
      Get
        Return Me._flag
      End Get
    End Property

    Public ReadOnly Property FullPath As String Implements ValteRix.Shell.IShellItem.FullPath
      Get
        Return Me._fullPath
      End Get
    End Property

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Each Uri entry overwrites the previous one, so with several Uri entries the last decides the
    ''' path, code page and flag. Entries of any other type are ignored.
    ''' </summary>
    Public Sub ProcessItemIdList(ByVal shellItems As List(Of ItemID)) Implements ValteRix.Shell.IShellItem.ProcessItemIdList
      For Each shellItem As ItemID In shellItems
        Dim itemIDType As ItemIDType = shellItem.[Type]
        If itemIDType = ItemIDType.RootFolder Then
          Continue For
        End If
        If itemIDType = ItemIDType.Uri Then
          Me.GetUriItem(shellItem)
        End If
      Next
    End Sub

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' ItemUri absorbs its own parse errors, so an unreadable entry usually yields empty Url and
    ''' Fragment. FullPath then becomes empty, replacing any earlier value.
    ''' </summary>
    Private Sub GetUriItem(ByVal itemId As ItemID)
      Try
        Dim uriItem As ItemUri = New ItemUri(Me._rootFolder)
        uriItem.ReadFrom(itemId.Data)
        Me._codePage = uriItem.CodePage
        Me._flag = uriItem.Flag
        Me._fullPath = uriItem.Url & uriItem.Fragment
      Catch ex As Exception

      End Try
    End Sub

#End Region

  End Class
End Namespace
