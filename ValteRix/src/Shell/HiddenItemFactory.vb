' Maps a hidden-item identifier read from a shell item's extra data to the block class that parses
' that identifier's layout. HiddenItems.TryRead calls Create after peeking at an item's id, then
' rewinds and lets the returned block read itself. Every block is built with the same text
' encoding that the collection was given. An unrecognised id yields Nothing, which the caller
' treats as the end of the parseable items.
Imports System.Text

Namespace Shell
Public NotInheritable Class HiddenItemFactory

    ''' <summary>
    ''' A private constructor stops instances from being made, since the only member is shared.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' Returns a new, unread block for the id, or Nothing when no case matches; the caller must
    ''' still call ReadFrom on the block it gets.
    ''' </summary>
    Friend Shared Function Create(itemId As HiddenItemId, encoding As Encoding) As HiddenItem
        Dim item As HiddenItem

        Select Case itemId
            Case HiddenItemId.Empty
                item = New HiddenItemBlock00(encoding)
            Case HiddenItemId.UrlFragment
                item = New HiddenItemBlockUrlFragment(encoding)
            Case HiddenItemId.UrlQuery
                item = New HiddenItemBlockUrlQuery(encoding)
            Case HiddenItemId.Junction
                item = New HiddenItemBlockJunction(encoding)
            Case HiddenItemId.IdFolderEx
                item = New HiddenItemBlockIdFolderEx(encoding)
            Case HiddenItemId.DocFindData
                item = New HiddenItemBlockDocFindData(encoding)
            Case HiddenItemId.Personalized
                item = New HiddenItemBlockPersonalized(encoding)
            ' The Recycle2 id is parsed by HiddenItemBlockRecycle, not by a class named after that
            ' id.
            Case HiddenItemId.Recycle2
                item = New HiddenItemBlockRecycle(encoding)
            Case HiddenItemId.RecycleBindData
                item = New HiddenItemBlockRecycleBindData(encoding)
            Case HiddenItemId.RecycleBinOriginal
                item = New HiddenItemBlockRecycleBinOriginal(encoding)
            Case HiddenItemId.ParentFolder
                item = New HiddenItemBlockParentFolder(encoding)
            Case HiddenItemId.StartPaneData
                item = New HiddenItemBlockStartPaneData(encoding)
            Case HiddenItemId.NavigateMarker
                item = New HiddenItemBlockNavigateMarker(encoding)
            Case HiddenItemId.Beef000E
                item = New HiddenItemBlock0E(encoding)
            Case HiddenItemId.Beef0010
                item = New HiddenItemBlock10(encoding)
            Case HiddenItemId.Beef0013
                item = New HiddenItemBlock13(encoding)
            Case HiddenItemId.Beef0014
                item = New HiddenItemBlock14(encoding)
            Case HiddenItemId.Beef0016
                item = New HiddenItemBlock16(encoding)
            Case HiddenItemId.Beef0017
                item = New HiddenItemBlock17(encoding)
            Case HiddenItemId.Beef0019
                item = New HiddenItemBlock19(encoding)
            Case HiddenItemId.Beef001A
                item = New HiddenItemBlock1A(encoding)
            Case HiddenItemId.Beef001D
                item = New HiddenItemBlock1D(encoding)
            Case HiddenItemId.Beef001E
                item = New HiddenItemBlock1E(encoding)
            Case HiddenItemId.Beef0021
                item = New HiddenItemBlock21(encoding)
            Case HiddenItemId.Beef0025
                item = New HiddenItemBlock25(encoding)
            Case HiddenItemId.Beef0026
                item = New HiddenItemBlock26(encoding)
            Case HiddenItemId.Beef0029
                item = New HiddenItemBlock29(encoding)
            Case HiddenItemId.Beef001B
                item = New HiddenItemBlock1B(encoding)
            ' Nothing here makes HiddenItems.TryRead stop the loop and return True with only the
            ' blocks already read.
            Case Else
                item = Nothing
        End Select

        Return item
    End Function
End Class
End Namespace
