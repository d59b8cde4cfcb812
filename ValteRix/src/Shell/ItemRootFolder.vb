' Interprets the first item identifier of a list as the root folder: type byte, folder id byte,
' then a 16-byte class id.
Namespace Shell
Public Class ItemRootFolder
    Private _clsId As Guid
    Private ReadOnly _id As Byte
    Private ReadOnly _folderId As Byte

    Public Sub New(item As ItemID)
        _id = CByte(item.Type)
        ' Data(0) is the type, so the folder id is the second byte.
        _folderId = item.Data(1)

        ' Folder entries carry no class id, so ClsId stays Guid.Empty.
        If item.Type = ItemIDType.FolderEntry Then
            Return
        End If

        ' Copies data bytes 2 to 17 into the class id; shorter data throws
        ' IndexOutOfRangeException.
        Dim data = New Byte(15) {}

        For index = 0 To 15
            data(index) = item.Data(index + 2)
        Next

        _clsId = New Guid(data)
    End Sub

    Public ReadOnly Property ClsId As Guid
        Get
            Return _clsId
        End Get
    End Property

    Public ReadOnly Property Id As Byte
        Get
            Return _id
        End Get
    End Property

    Public ReadOnly Property FolderId As Byte
        Get
            Return _folderId
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return String.Format("Id:0x{0:X2} FolderId:0x{1:X2} ClsId:{2}", Id, FolderId, ClsId)
    End Function

    Public Function GetDisplayName() As String
        Return "Root Folder"
    End Function
End Class
End Namespace
