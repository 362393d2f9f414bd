Imports System.Xml

''' <summary>
''' Start, the catalogue file and the drive marks (jobs 1, 2 and 6).
''' </summary>
Public Class CatalogTests

    <Fact>
    Public Sub StartWithoutCatalogueShowsTheFourRootsAndTheDrives()
        ' With no catalogue the tree holds four roots: the computer, the latest search, the
        ' favourites and the external programs.
        Dim form As Manager = StartManager()
        Try
            Assert.Equal(4, form.TreeView.Nodes.Count)
            Assert.Equal(My.Computer.Name, form.TreeView.Nodes(0).Text)
            Assert.Equal("お気に入りの検索", form.TreeView.Nodes(2).Text)
            Assert.IsType(Of cTreeComputer)(form.TreeView.Nodes(0).Tag)
            Assert.IsType(Of cTreeQueryRoot)(form.TreeView.Nodes(1).Tag)
            Assert.IsType(Of cTreeQueryRoot)(form.TreeView.Nodes(2).Tag)
            Assert.IsType(Of cTreeExtProgRoot)(form.TreeView.Nodes(3).Tag)
            ' The list view is set up with its five columns.
            Assert.Equal(5, form.ListView.Columns.Count)
            ' No drive is catalogued, so the count is 0.
            Assert.Equal("0個のドライブ ", form.ToolStripStatusLabel1.Text)
        Finally
            form.Close()
        End Try
        ' Nothing changed, so nothing is written.
        Assert.False(File.Exists(Manager.CatalogFileName))
    End Sub

    <Fact>
    Public Sub Version2CatalogueLoadsDrivesInNameOrderWithTheirMarks()
        ' The file holds DATA, BACKUP and ARCHIVE in that order, and the tree sorts them by name.
        Dim form As Manager = StartManager(Catalogs.Version2)
        Try
            Dim nodeComputer As TreeNode = form.TreeView.Nodes(0)
            Assert.Equal(New String() {"ARCHIVE - 0.00GB", "BACKUP - 0.00GB", "DATA - 50.00GB"},
                         nodeComputer.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToArray())
            Assert.Equal(New String() {"ARCHIVE", "BACKUP", "DATA"}, Rows(form).ToArray())
            ' The icon follows each drive's Status attribute: 2 gives EXCLUDE_QUERY, 1 HDD_BROKEN
            ' and 0 HDD.
            Assert.Equal(TvImg.EXCLUDE_QUERY, nodeComputer.Nodes(0).ImageIndex)
            Assert.Equal(TvImg.HDD_BROKEN, nodeComputer.Nodes(1).ImageIndex)
            Assert.Equal(TvImg.HDD, nodeComputer.Nodes(2).ImageIndex)
            ' Version 2.0 keeps the file's folder order and amounts.
            Dim nodeData As TreeNode = nodeComputer.Nodes(2)
            ' Tree folders keep the file's order, music before docs, while the list view sorts
            ' them by name.
            Assert.Equal("music", nodeData.Nodes(0).Text)
            ' FolderAmount is read from the file: for docs, 3000 = 1500 + 1500.
            Assert.Equal(3000, DirectCast(nodeData.Nodes(1).Tag, cTreeFolder).FolderAmount)
            ' ListFiles holds only the files at the drive's root, readme.txt and big.bin.
            Assert.Equal(2, DirectCast(nodeData.Tag, cTreeDrive).ListFiles.Count)
            ' The favourites root holds the two query folders 音楽 and 文書.
            Assert.Equal(2, form.TreeView.Nodes(2).Nodes.Count)
            Assert.Equal(2, DirectCast(form.TreeView.Nodes(3).Tag, cTreeExtProgRoot).m_listPrograms.Count)
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Version1CatalogueTakesTheCompatiblePath()
        Dim form As Manager = StartManager(Catalogs.Version1)
        Try
            ' Here the folders are sorted by name, although the file holds zeta, Alpha and beta.
            Dim nodeDrive As TreeNode = form.TreeView.Nodes(0).Nodes(0)
            Assert.Equal(New String() {"Alpha", "beta", "zeta"}, nodeDrive.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToArray())
            ' The amounts are computed from the contents: Alpha = inner 30 + b.dat 12 = 42.
            Assert.Equal(42, DirectCast(nodeDrive.Nodes(0).Tag, cTreeFolder).FolderAmount)
            Assert.Equal(30, DirectCast(nodeDrive.Nodes(0).Nodes(0).Tag, cTreeFolder).FolderAmount)
            Dim nodeFavourites As TreeNode = form.TreeView.Nodes(2)
            Assert.Equal(1, nodeFavourites.Nodes.Count)
            ' The flat queries are gathered into one favourites folder and kept in file order.
            Assert.Equal("V1.0お気に入りフォルダ", nodeFavourites.Nodes(0).Text)
            Assert.Equal(New String() {"dat", "zeta"}, nodeFavourites.Nodes(0).Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToArray())
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub DriveMarksAndDeletionSurviveCloseAndStart()
        Dim form As Manager = StartManager(Catalogs.Version2)
        Dim nodeComputer As TreeNode = form.TreeView.Nodes(0)
        ' DATA: broken on; BACKUP: broken off; ARCHIVE: deleted.
        RightClick(form, Child(nodeComputer, "DATA"))
        ' Mark broken toggles the flag: DATA goes from normal to broken and BACKUP from broken
        ' back to normal.
        form.TvToolStripMenuMarkBroken.PerformClick()
        Assert.Equal(TvImg.HDD_BROKEN, Child(nodeComputer, "DATA").ImageIndex)
        RightClick(form, Child(nodeComputer, "BACKUP"))
        form.TvToolStripMenuMarkBroken.PerformClick()
        RightClick(form, Child(nodeComputer, "ARCHIVE"))
        Dim strAsked As String = Nothing
        OnMessageBox(DialogResult.OK, Sub(s) strAsked = s)
        ' Deletion asks first, and the OK answer lets it go ahead.
        form.TvToolStripMenuItemDel.PerformClick()
        Assert.Equal("削除しますが、よろしいですか？", strAsked)
        ' A saved hit on the deleted drive is left out of the query's list.
        form.TreeView.SelectedNode = Child(Child(form.TreeView.Nodes(2), "音楽"), "mp3$")
        ' gone.mp3 is not among DATA's catalogued files yet is still listed, so the list comes
        ' from the saved hits and not from a new search.
        Assert.Equal(New String() {"gone.mp3", "song.mp3"}, Rows(form).ToArray())
        ' Not attached, so no rescan: a warning and the drive stays.
        RightClick(form, Child(nodeComputer, "DATA"))
        OnMessageBox(DialogResult.OK, Sub(s) strAsked = s)
        ' A rescan needs the physical drive, and DATA's E: is not attached.
        form.TvToolStripMenuItemReQuery.PerformClick()
        Assert.Equal("物理ドライブが存在しないため、再検索はできません。", strAsked)
        ' Closing writes the catalogue, because the marks and the deletion changed it.
        form.Close()

        Dim xmlDoc As New XmlDocument
        xmlDoc.Load(Manager.CatalogFileName)
        ' The written file is marked version 2.0, so the next start takes the version 2 path.
        Assert.Equal("2.0", xmlDoc.DocumentElement("ENVIRONMENT").GetAttribute("Version"))

        ' A new Manager loads the file that was just written.
        form = New Manager()
        form.Show()
        Try
            nodeComputer = form.TreeView.Nodes(0)
            ' The deletion of ARCHIVE was kept.
            Assert.Equal(2, nodeComputer.Nodes.Count)
            Assert.True(DirectCast(Child(nodeComputer, "DATA").Tag, cTreeDrive).Broken)
            Assert.False(DirectCast(Child(nodeComputer, "BACKUP").Tag, cTreeDrive).Broken)
            ' Excluding and including again.
            RightClick(form, Child(nodeComputer, "BACKUP"))
            ' The same menu item toggles the mark; because BACKUP is no longer broken, clearing
            ' the mark puts the HDD icon back.
            form.TvToolStripMenuExcludeQuery.PerformClick()
            Assert.True(DirectCast(Child(nodeComputer, "BACKUP").Tag, cTreeDrive).ExcludeQuery)
            Assert.Equal(TvImg.EXCLUDE_QUERY, Child(nodeComputer, "BACKUP").ImageIndex)
            form.TvToolStripMenuExcludeQuery.PerformClick()
            Assert.False(DirectCast(Child(nodeComputer, "BACKUP").Tag, cTreeDrive).ExcludeQuery)
            Assert.Equal(TvImg.HDD, Child(nodeComputer, "BACKUP").ImageIndex)
        Finally
            form.Close()
        End Try
    End Sub

End Class
