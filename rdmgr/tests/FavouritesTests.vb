''' <summary>
''' Favourite searches: folders, queries in them, updates and drags (job 5).
''' </summary>
Public Class FavouritesTests

    ''' <summary>
    ''' Collects only the labels of the node's direct children, in tree order, so order checks
    ''' against expected arrays ignore anything nested deeper.
    ''' </summary>
    Private Shared Function Texts(ByVal node As TreeNode) As String()
        Return node.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToArray()
    End Function

    <Fact>
    Public Sub NewFolderTakesTheLatestSearchAndFolderAndQueryCanBeDeleted()
        ' StartManager writes the catalogue into a fresh data folder before the window opens, so
        ' the favourites root at index 2 starts with exactly the folders that catalogue holds.
        Dim form As Manager = StartManager(Catalogs.Version2)
        Dim nodeFavourites As TreeNode = form.TreeView.Nodes(2)
        ' RightClick only stores the node in g_tvNodeFocus, the field the context-menu handlers
        ' act on, so the next menu click makes the folder under the favourites root.
        RightClick(form, nodeFavourites)
        form.ToolStripMenuMakeNewFolder.PerformClick()
        ' Child matches by prefix, so the new folder is found even if a suffix follows the default
        ' label.
        Dim nodeFolder As TreeNode = Child(nodeFavourites, "新しいお気に入りフォルダ")
        Rename(nodeFolder, "ゲーム")
        ' The rename has to reach the folder object in the Tag, not just the node label, because
        ' the add-to-favourites menu and the saved catalogue show that name.
        Assert.Equal("ゲーム", DirectCast(nodeFolder.Tag, cTreeQueryFolder).FolderName)

        form.cbQueryWord.Text = "song"
        form.btnQuery.PerformClick()
        ' The first child of the latest-searches root is the "song" search just run, and it
        ' becomes the focus for adding to favourites.
        RightClick(form, form.TreeView.Nodes(1).Nodes(0))
        form.ToolStripMenuAddToFavorites.ShowDropDown()
        ' The dropdown lists folders in tree order, so the new folder is third and
        ' DropDownItems(2) targets it.
        Assert.Equal(New String() {"音楽", "文書", "ゲーム"}, form.ToolStripMenuAddToFavorites.DropDownItems.Cast(Of ToolStripItem).Select(Function(i) i.Text).ToArray())
        form.ToolStripMenuAddToFavorites.DropDownItems(2).PerformClick()
        Assert.Equal(New String() {"song"}, Texts(nodeFolder))
        Assert.Same(nodeFolder.Nodes(0), form.TreeView.SelectedNode)
        ' Adding also selects the new query node, which fills the list with its results at once.
        Assert.Equal(New String() {"song.mp3"}, Rows(form).ToArray())

        ' The same word again asks before it searches again.
        Dim strAsked As String = Nothing
        ' The timer is armed before the click because the message box is modal and blocks
        ' PerformClick until the timer answers it; even after Yes the folder still holds a single
        ' query.
        OnMessageBox(DialogResult.Yes, Sub(s) strAsked = s)
        form.ToolStripMenuAddToFavorites.DropDownItems(2).PerformClick()
        Assert.Equal("同じ検索文字列があります。再検索しますか？", strAsked)
        Assert.Equal(1, nodeFolder.Nodes.Count)

        RightClick(form, nodeFolder.Nodes(0))
        OnMessageBox(DialogResult.OK)
        form.ToolStripMenuDeleteQuery.PerformClick()
        Assert.Equal(0, nodeFolder.Nodes.Count)
        ' Cancel keeps the folder, OK deletes it.
        RightClick(form, Child(nodeFavourites, "文書"))
        ' Cancel must leave this folder in place, which the order check below confirms.
        OnMessageBox(DialogResult.Cancel)
        form.ToolStripMenuDeleteQueryFolder.PerformClick()
        RightClick(form, Child(nodeFavourites, "音楽"))
        OnMessageBox(DialogResult.OK)
        form.ToolStripMenuDeleteQueryFolder.PerformClick()
        Assert.Equal(New String() {"文書", "ゲーム"}, Texts(nodeFavourites))
        form.Close()

        ' A plain new Manager reuses the same data folder, so this proves the deletions and the
        ' rename were written on close.
        form = New Manager()
        form.Show()
        Assert.Equal(New String() {"文書", "ゲーム"}, Texts(form.TreeView.Nodes(2)))
        form.Close()
    End Sub

    <Fact>
    Public Sub UpdateOneQueryThenAllOfAFolderAndKeepARename()
        Dim form As Manager = StartManager(Catalogs.Version2)
        Dim nodeFolder As TreeNode = Child(form.TreeView.Nodes(2), "音楽")
        ' Selecting a query node lists the results stored with it in the catalogue.
        form.TreeView.SelectedNode = nodeFolder.Nodes(0)
        Assert.Equal(New String() {"gone.mp3", "old.mp3", "song.mp3"}, Rows(form).ToArray())

        ' Each of these alone is a change that is written on close.
        RightClick(form, nodeFolder.Nodes(0))
        form.ToolStripMenuUpdateQuery.PerformClick()
        form.Close()
        form = New Manager()
        form.Show()
        nodeFolder = Child(form.TreeView.Nodes(2), "音楽")
        form.TreeView.SelectedNode = nodeFolder.Nodes(0)
        ' After reopening, the updated results have replaced the stored three: one name is gone
        ' and one is new.
        Assert.Equal(New String() {"other.mp3", "song.mp3"}, Rows(form).ToArray())

        RightClick(form, nodeFolder)
        form.ToolStripMenuQueryFolderQueryAll.PerformClick()
        ' Rerunning every query leaves the folder itself selected.
        Assert.Same(nodeFolder, form.TreeView.SelectedNode)
        form.Close()
        form = New Manager()
        form.Show()
        form.TreeView.SelectedNode = Child(form.TreeView.Nodes(2), "音楽")
        Assert.Equal(New String() {"2", "1"}, form.ListView.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(1).Text).ToArray())

        ' A label rename alone must also count as a change to write.
        Rename(Child(form.TreeView.Nodes(2), "文書"), "書類")
        form.Close()
        form = New Manager()
        form.Show()
        Assert.Equal(New String() {"音楽", "書類"}, Texts(form.TreeView.Nodes(2)))
        form.Close()
    End Sub

    <Fact>
    Public Sub QueriesDragIntoAFolderAndWithinIt()
        Dim form As Manager = StartManager(Catalogs.Version2)
        Dim nodeMusic As TreeNode = Child(form.TreeView.Nodes(2), "音楽")
        Dim nodeDocs As TreeNode = Child(form.TreeView.Nodes(2), "文書")
        form.cbQueryWord.Text = "txt$"
        form.btnQuery.PerformClick()

        ' From the list of latest searches onto a favourites folder.
        form.TreeView.SelectedNode = form.TreeView.Nodes(1)
        form.ListView.Items(0).Selected = True
        ' Dragged over a folder and out of the tree, the folder loses its highlight.
        Dim colorDocs As Drawing.Color = nodeDocs.BackColor
        ' DropOn converts the node's centre to screen coordinates and calls the tree's protected
        ' drag-over handler, so the hit test lands on the folder.
        DropOn(form.TreeView, Center(nodeDocs.Bounds), form.ListView.SelectedItems, DragDropEffects.Copy, "OnDragOver")
        Assert.Equal(Drawing.Color.Aqua, nodeDocs.BackColor)
        ' Leaving must restore the colour the node had before, not a fixed one.
        CallPrivate(form.TreeView, "OnDragLeave", EventArgs.Empty)
        Assert.Equal(colorDocs, nodeDocs.BackColor)
        DropOn(form.TreeView, Center(nodeDocs.Bounds), form.ListView.SelectedItems, DragDropEffects.Copy)
        Assert.Equal(New String() {"txt$"}, Texts(nodeDocs))

        ' Within a folder a query goes before the one it is dropped on.
        nodeMusic.Expand()
        ' Dropping the second query on the first with Move puts it before its target, so it
        ' becomes first and the former first becomes second.
        DropOn(form.TreeView, Center(nodeMusic.Nodes(0).Bounds), nodeMusic.Nodes(1), DragDropEffects.Move)
        Assert.Equal(New String() {"^music$", "mp3$", "^music$"}, Texts(nodeMusic))
        Assert.Equal(3, DirectCast(nodeMusic.Nodes(1).Tag, cTreeQuery).QueryList.Count)
        form.Close()

        form = New Manager()
        form.Show()
        ' Only the drop into the folder is checked after reopening.
        Assert.Equal(New String() {"txt$"}, Texts(Child(form.TreeView.Nodes(2), "文書")))
        form.Close()
    End Sub

End Class
