Imports System.Collections.Generic

Namespace Shell
    ''' <summary>
    ''' A root folder that turns the items below it into a path.
    ''' </summary>
    Public Interface IShellItem
        ReadOnly Property DisplayName As String
        ReadOnly Property FullPath As String
        Sub ProcessItemIdList(shellItems As List(Of ItemID))
    End Interface
End Namespace
