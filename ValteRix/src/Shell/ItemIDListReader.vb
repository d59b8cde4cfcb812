' Derives path, time and attribute details from an item identifier list by looking at its first
' entry as the root folder. The root's class id selects one of three root readers: Internet
' Explorer, My Computer or network computers and devices. The chosen reader processes the list,
' and its results are copied into this object's read-only properties. For any other class id, only
' ClsId and FolderId are set, and the remaining properties keep their defaults: empty strings,
' default dates and zero values.
Imports System.IO

Namespace Shell
Public Class ItemIDListReader

    Private _rootFolder As ItemRootFolder
    Private _accessed As DateTime
    Private _attributes As FileAttributes
    Private _clsId As Guid
    Private _codepage As Int32
    Private _created As DateTime
    Private _description As String = String.Empty
    Private _folderId As Byte
    Private _fullPath As String = String.Empty
    Private _lastModified As DateTime
    Private _networkType As String = String.Empty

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

    Public ReadOnly Property ClsId As Guid
        Get
            Return _clsId
        End Get
    End Property

    Public ReadOnly Property CodePage As Int32
        Get
            Return _codepage
        End Get
    End Property

    Public ReadOnly Property Created As DateTime
        Get
            Return _created
        End Get
    End Property

    Public ReadOnly Property Description As String
        Get
            Return _description
        End Get
    End Property

    Public ReadOnly Property FolderId As Byte
        Get
            Return _folderId
        End Get
    End Property

    Public ReadOnly Property FullPath As String
        Get
            Return _fullPath
        End Get
    End Property

    Public ReadOnly Property LastModified As DateTime
        Get
            Return _lastModified
        End Get
    End Property

    Public ReadOnly Property NetworkType As String
        Get
            Return _networkType
        End Get
    End Property

    Public Sub ReadFromIDList(idList As List(Of ItemID))
        ' First throws on an empty list, and ItemRootFolder needs at least 18 data bytes unless
        ' the entry is a folder entry.
        Me._rootFolder = New ItemRootFolder(idList.First())
        _clsId = Me._rootFolder.ClsId
        _folderId = Me._rootFolder.FolderId

        ' The branch depends only on the root class id, and each selected reader is given the
        ' whole list rather than the current item.
        For Each item In idList
            ' The Internet Explorer root supplies only a code page and a path.
            If (_clsId = ShellFolder.CLSIDInternetExplorer) Then
                Dim reader = New RootInternetExplorer(Me._rootFolder)
                reader.ProcessItemIdList(idList)

                _codepage = reader.CodePage
                _fullPath = reader.FullPath
            ElseIf (_clsId = ShellFolder.CLSIDMyComputer) Then
                Dim reader = New RootMyComputer(Me._rootFolder)
                reader.ProcessItemIdList(idList)

                _accessed = reader.Accessed
                _attributes = reader.Attributes
                _created = reader.Created
                _fullPath = reader.FullPath
                _lastModified = reader.LastModified
            ElseIf (_clsId = ShellFolder.CLSIDNetworkComputersAndDevices) Then
                Dim reader = New RootNetworkComputersAndDevices(Me._rootFolder)
                reader.ProcessItemIdList(idList)

                _accessed = reader.Accessed
                _attributes = reader.Attributes
                _created = reader.Created
                _description = reader.Description
                _fullPath = reader.FullPath
                _lastModified = reader.LastModified
                _networkType = reader.NetworkType
            End If
        Next
    End Sub
End Class
End Namespace
