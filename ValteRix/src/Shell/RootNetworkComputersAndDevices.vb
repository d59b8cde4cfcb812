' Builds a network path for a Network shell item from its item ID list. A network share
' contributes its name plus a backslash, along with its network type and description. Folder
' entries add long names with backslashes, and a file entry adds its long name and its dates and
' attributes. Only share, folder and file entries change the result. As in RootMyComputer, the
' path builder is never reset and each entry's parse errors are absorbed.
Imports System.Collections.Generic
Imports System.IO
Imports System.Text

Namespace Shell
  ''' <summary>
  ''' Represents Network Neighborhood special folder item.
  ''' </summary>
  Public Class RootNetworkComputersAndDevices
    Implements IShellItem

#Region "Private Fields"

    Private ReadOnly _rootFolder As ItemRootFolder

    ''' <summary>
    ''' Appended to by the share, folder and file handlers in list order. FullPath reads it on every
    ''' access.
    ''' </summary>
    Private ReadOnly _fullPath As StringBuilder

    Private _accessed As DateTime
    Private _attributes As System.IO.FileAttributes
    Private _created As DateTime
    ''' <summary>
    ''' Set from the last network share that parses. Stays empty if there is none.
    ''' </summary>
    Private _description As String = String.Empty
    Private _lastModified As DateTime
    ''' <summary>
    ''' Like Description, this comes from the last share that parses.
    ''' </summary>
    Private _networkType As String = String.Empty

#End Region

#Region "Constructors"

    Public Sub New(ByVal rootFolder As ItemRootFolder)
      Me._rootFolder = rootFolder
      Me._fullPath = New StringBuilder()
    End Sub

#End Region

#Region "Public Properties"

    Public ReadOnly Property Accessed As DateTime
      Get
        Return Me._accessed
      End Get
    End Property

    Public ReadOnly Property Attributes As System.IO.FileAttributes
      Get
        Return Me._attributes
      End Get
    End Property

    Public ReadOnly Property Created As DateTime
      Get
        Return Me._created
      End Get
    End Property

    Public ReadOnly Property Description As String
      Get
        Return Me._description
      End Get
    End Property

    Public ReadOnly Property DisplayName As String Implements ValteRix.Shell.IShellItem.DisplayName
      Get
        Return "Network"
      End Get
    End Property

    Public ReadOnly Property FullPath As String Implements ValteRix.Shell.IShellItem.FullPath
      Get
        Return Me._fullPath.ToString()
      End Get
    End Property

    Public ReadOnly Property LastModified As DateTime
      Get
        Return Me._lastModified
      End Get
    End Property

    Public ReadOnly Property NetworkType As String
      Get
        Return Me._networkType
      End Get
    End Property

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Example trace: share "S", folder "docs", file "r.txt" gives "S\docs\r.txt". Root folder
    ''' entries reach an empty case, and unlisted types fall through, so neither alters any field.
    ''' </summary>
    Public Sub ProcessItemIdList(ByVal shellItems As List(Of ItemID)) Implements ValteRix.Shell.IShellItem.ProcessItemIdList
      For Each shellItem As ItemID In shellItems
        Dim itemIdType As ItemIDType = shellItem.[Type]
        Select Case itemIdType
          Case ItemIDType.Type00
            Me.GetType00Item(shellItem)

          Case ItemIDType.RootFolder

          Case ItemIDType.NetworkShare
            Me.GetNetworkShareItem(shellItem)

          Case ItemIDType.FolderEntry
            Me.GetFolderEntryItem(shellItem)

          Case ItemIDType.FileEntry
            Me.GetFileEntryItem(shellItem)

        End Select
      Next
    End Sub

#End Region

#Region "Private Methods"

    Private Sub GetType00Item(ByVal itemId As ItemID)
    End Sub


    ''' <summary>
    ''' NetworkType and Description are copied even when Name is empty, so an unnamed share still
    ''' sets them. If ReadFrom throws, the path and both fields stay as they were.
    ''' </summary>
    Private Sub GetNetworkShareItem(ByVal itemId As ItemID)
      Try
        Dim networkShare As ItemNetworkShare = New ItemNetworkShare(Me._rootFolder)
        networkShare.ReadFrom(itemId.Data)
        If Not String.IsNullOrEmpty(networkShare.Name) Then
          Me._fullPath.Append(networkShare.Name)
          Me._fullPath.Append("\"c)
        End If
        Me._networkType = networkShare.NetworkType
        Me._description = networkShare.Description
      Catch ex As Exception
      End Try
    End Sub


    ''' <summary>
    ''' A folder with no long name adds neither the name nor the backslash.
    ''' </summary>
    Private Sub GetFolderEntryItem(ByVal itemId As ItemID)
      Try
        Dim pathComponent As ItemPathComponent = New ItemPathComponent(Me._rootFolder)
        pathComponent.ReadFrom(itemId.Data)
        If Not String.IsNullOrEmpty(pathComponent.LongName) Then
          Me._fullPath.Append(pathComponent.LongName)
          Me._fullPath.Append("\"c)
        End If
      Catch ex As Exception
      End Try
    End Sub


    ''' <summary>
    ''' The name is appended even if empty and gets no trailing separator. The last file entry
    ''' decides the accessed, created and modified times and the attributes.
    ''' </summary>
    Private Sub GetFileEntryItem(ByVal itemId As ItemID)
      Try
        Dim pathComponent As ItemPathComponent = New ItemPathComponent(Me._rootFolder)
        pathComponent.ReadFrom(itemId.Data)
        Me._fullPath.Append(pathComponent.LongName)
        Me._accessed = pathComponent.Accessed
        Me._attributes = pathComponent.Attributes
        Me._created = pathComponent.Created
        Me._lastModified = pathComponent.LastModified
      Catch ex As Exception
      End Try
    End Sub

#End Region

  End Class
End Namespace
