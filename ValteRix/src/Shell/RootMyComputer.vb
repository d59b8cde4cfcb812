' Rebuilds a file system path for a My Computer shell item by walking its item ID list in order. A
' volume name is appended as is, each folder entry adds its long name and a backslash, and a file
' entry adds its long name and supplies timestamps and attributes. The StringBuilder is created
' once and never cleared, so a second ProcessItemIdList call appends a second path after the
' first. Parse errors are absorbed per entry, so an unreadable entry simply drops out of the path.
Imports System.Collections.Generic
Imports System.IO
Imports System.Text

Namespace Shell

    Public Class RootMyComputer
        Implements IShellItem

#Region "Private Fields"

        Private ReadOnly _rootFolder As ItemRootFolder

        ''' <summary>
        ''' Collects path pieces in the order the entries arrive. FullPath rebuilds the string on
        ''' every access.
        ''' </summary>
        Private ReadOnly _fullPath As StringBuilder

        Private _accessed As DateTime

        Private _attributes As FileAttributes

        Private _created As DateTime

        Private _lastModified As DateTime

#End Region

#Region "Constructors"

        Public Sub New(rootFolder As ItemRootFolder)
            _rootFolder = rootFolder
            _fullPath = New StringBuilder()
        End Sub

#End Region

#Region "Public Properties"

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

        Public ReadOnly Property DisplayName As String Implements IShellItem.DisplayName
            Get
                Return "My Computer"
            End Get
        End Property

        Public ReadOnly Property FullPath As String Implements IShellItem.FullPath
            Get
                Return _fullPath.ToString()
            End Get
        End Property

        Public ReadOnly Property LastModified As DateTime
            Get
                Return _lastModified
            End Get
        End Property

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' The path is concatenated exactly in list order. Example: volume "X", folder "Users",
        ''' file "a.txt" gives "XUsers\a.txt", because the volume name gets no separator of its own.
        ''' Types other than volume, folder and file entries change nothing.
        ''' </summary>
        Public Sub ProcessItemIdList(shellItems As List(Of ItemID)) Implements IShellItem.ProcessItemIdList
            For Each shellItem As ItemID In shellItems
                Dim itemIdType As ItemIDType = shellItem.Type
                If itemIdType = ItemIDType.RootFolder Then
                    Continue For
                End If
                Select Case itemIdType
                    Case ItemIDType.VolumeName
                        Me.GetVolumeNameItem(shellItem)

                    Case ItemIDType.FolderEntry
                        Me.GetFolderEntryItem(shellItem)

                    Case ItemIDType.FileEntry
                        Me.GetFileEntryItem(shellItem)

                End Select
            Next
        End Sub

#End Region

#Region "Private Methods"

        ''' <summary>
        ''' A missing or empty name adds nothing. Exceptions rethrown by ItemVolumeName end here.
        ''' </summary>
        Private Sub GetVolumeNameItem(itemId As ItemID)
            Try
                Dim volumeName As New ItemVolumeName(_rootFolder)
                volumeName.ReadFrom(itemId.Data)
                If Not String.IsNullOrEmpty(volumeName.Name) Then
                    _fullPath.Append(volumeName.Name)
                End If
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' A folder with no long name is skipped entirely, including its separator.
        ''' </summary>
        Private Sub GetFolderEntryItem(itemId As ItemID)
            Try
                Dim pathComponent As New ItemPathComponent(_rootFolder)
                pathComponent.ReadFrom(itemId.Data)
                If Not String.IsNullOrEmpty(pathComponent.LongName) Then
                    _fullPath.Append(pathComponent.LongName)
                    _fullPath.Append("\"c)
                End If
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' The long name is appended with no emptiness check and no trailing separator, so several
        ''' file entries would run together. The last file entry decides the dates and attributes.
        ''' If ReadFrom throws, nothing is appended and the earlier values stay.
        ''' </summary>
        Private Sub GetFileEntryItem(itemId As ItemID)
            Try
                Dim pathComponent As New ItemPathComponent(_rootFolder)
                pathComponent.ReadFrom(itemId.Data)

                _fullPath.Append(pathComponent.LongName)

                _accessed = pathComponent.Accessed
                _attributes = pathComponent.Attributes

                _created = pathComponent.Created

                _lastModified = pathComponent.LastModified
            Catch
            End Try
        End Sub

#End Region

    End Class
End Namespace
