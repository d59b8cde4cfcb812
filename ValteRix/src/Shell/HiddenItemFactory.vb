Imports System.Text

Namespace Shell
''' <summary>
''' Maps a hidden block id to the class that parses that block; it holds no state.
''' </summary>
Public NotInheritable Class HiddenItemFactory

    ''' <summary>
    ''' The private constructor leaves only the shared Create method in use.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Each parser receives the encoding that the owning HiddenItems list was given.
    ''' </summary>
    Friend Shared Function Create(itemId As HiddenItemId, encoding As Encoding) As HiddenItem
        Dim reader As HiddenItem

        Select Case itemId
            Case HiddenItemId.Empty
                reader = New HiddenItemBlock00(encoding)
            Case HiddenItemId.UrlFragment
                reader = New HiddenItemBlockUrlFragment(encoding)
            Case HiddenItemId.UrlQuery
                reader = New HiddenItemBlockUrlQuery(encoding)
            Case HiddenItemId.Juntion
                reader = New HiddenItemBlockJunction(encoding)
            Case HiddenItemId.IdFolderEx
                reader = New HiddenItemBlockIdFolderEx(encoding)
            Case HiddenItemId.DocFindData
                reader = New HiddenItemBlockDocFindData(encoding)
            Case HiddenItemId.Personalized
                reader = New HiddenItemBlockPersonalized(encoding)
            Case HiddenItemId.Recycle2
                reader = New HiddenItemBlockRecycle(encoding)
            Case HiddenItemId.RecycleBindData
                reader = New HiddenItemBlockRecycleBindData(encoding)
            Case HiddenItemId.RecycleBinOriginal
                reader = New HiddenItemBlockRecycleBinOriginal(encoding)
            Case HiddenItemId.ParentFolder
                reader = New HiddenItemBlockParentFolder(encoding)
            Case HiddenItemId.StartPaneData
                reader = New HiddenItemBlockStartPaneData(encoding)
            Case HiddenItemId.NavigateMarker
                reader = New HiddenItemBlockNavigateMarker(encoding)
            Case HiddenItemId.Beef000E
                reader = New HiddenItemBlock0E(encoding)
            Case HiddenItemId.Beef0010
                reader = New HiddenItemBlock10(encoding)
            Case HiddenItemId.Beef0013
                reader = New HiddenItemBlock13(encoding)
            Case HiddenItemId.Beef0014
                reader = New HiddenItemBlock14(encoding)
            Case HiddenItemId.Beef0016
                reader = New HiddenItemBlock16(encoding)
            Case HiddenItemId.Beef0017
                reader = New HiddenItemBlock17(encoding)
            Case HiddenItemId.Beef0019
                reader = New HiddenItemBlock19(encoding)
            Case HiddenItemId.Beef001A
                reader = New HiddenItemBlock1A(encoding)
            Case HiddenItemId.Beef001D
                reader = New HiddenItemBlock1D(encoding)
            Case HiddenItemId.Beef001E
                reader = New HiddenItemBlock1E(encoding)
            Case HiddenItemId.Beef0021
                reader = New HiddenItemBlock21(encoding)
            Case HiddenItemId.Beef0025
                reader = New HiddenItemBlock25(encoding)
            Case HiddenItemId.Beef0026
                reader = New HiddenItemBlock26(encoding)
            Case HiddenItemId.Beef0029
                reader = New HiddenItemBlock29(encoding)
            Case HiddenItemId.Beef001B
                reader = New HiddenItemBlock1B(encoding)
            ' An id without a case here yields Nothing rather than a generic item.
            ' HiddenItems.TryRead then stops reading and keeps the blocks read so far, so callers
            ' must check for Nothing.
            Case Else
                reader = Nothing
        End Select

        Return reader
    End Function
End Class
End Namespace
