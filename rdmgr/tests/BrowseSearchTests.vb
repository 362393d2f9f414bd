''' <summary>
''' Browsing the catalogue and searching it (jobs 3 and 4).
''' </summary>
Public Class BrowseSearchTests

    <Fact>
    Public Sub DriveShowsFoldersAndFilesSortedBySizeAsNumbers()
        ' The computer node lists ARCHIVE, BACKUP and DATA in name order, so row 2 is DATA.
        Dim form As Manager = StartManager(Catalogs.Version2)
        Try
            ' A double-click on a drive row selects its tree node.
            Dim item As ListViewItem = form.ListView.Items(2)
            CallPrivate(form.ListView, "OnMouseDoubleClick", New MouseEventArgs(MouseButtons.Left, 2, Center(item.Bounds).X, Center(item.Bounds).Y, 0))
            ' The label shows free space: FreeSpace 53687091200 / 1073741824 = 50.00GB.
            Assert.Equal("DATA - 50.00GB", form.TreeView.SelectedNode.Text)
            ' Folders come before files, and each group is in name order.
            Assert.Equal(New String() {"docs", "music", "big.bin", "readme.txt"}, Rows(form).ToArray())
            ' The drive's few thousand bytes round down to 0.0MB.
            Assert.Equal("2個のフォルダ 2個のファイル 合計 0.0MB", form.ToolStripStatusLabel1.Text)

            ' Size, ascending: 50 before 1,000 though "1,000" sorts first as text. Folders stay first.
            CallPrivate(form.ListView, "OnColumnClick", New ColumnClickEventArgs(1))
            ' Ascending by size: music (400) before docs (3000), and readme.txt (50) before
            ' big.bin (1000).
            Assert.Equal(New String() {"music", "docs", "readme.txt", "big.bin"}, Rows(form).ToArray())
            ' A second click on the same column reverses the whole order, so the folders now come
            ' last.
            CallPrivate(form.ListView, "OnColumnClick", New ColumnClickEventArgs(1))
            Assert.Equal(New String() {"big.bin", "readme.txt", "docs", "music"}, Rows(form).ToArray())

            form.ListView.Items(0).Selected = True
            form.ListView.Items(1).Selected = True
            ' The two selected rows are big.bin and readme.txt: 1000 + 50 = 1050 bytes, shown as
            ' 1KB.
            Assert.Equal("1KB", form.ToolStripStatusLabel2.Text)

            ' A right press and release below the rows opens no menu.
            Dim ptEmpty As New Drawing.Point(10, form.ListView.ClientSize.Height - 5)
            CallPrivate(form.ListView, "OnMouseDown", New MouseEventArgs(MouseButtons.Right, 1, ptEmpty.X, ptEmpty.Y, 0))
            CallPrivate(form.ListView, "OnMouseUp", New MouseEventArgs(MouseButtons.Right, 1, ptEmpty.X, ptEmpty.Y, 0))
            Assert.False(form.LvContextMenuStrip.Visible)
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub SearchSkipsBrokenAndExcludedDrivesUnlessAsked()
        Dim form As Manager = StartManager(Catalogs.Version2)
        Try
            ' BACKUP is broken and ARCHIVE excluded, so only DATA is searched; the match ignores
            ' case, so SONG finds song.mp3.
            form.cbQueryWord.Text = "SONG"
            form.btnQuery.PerformClick()
            ' Node 1 is the latest-search root; each query becomes its only child and is selected.
            Dim nodeLatest As TreeNode = form.TreeView.Nodes(1)
            Assert.Equal(1, nodeLatest.Nodes.Count)
            Assert.Same(nodeLatest.Nodes(0), form.TreeView.SelectedNode)
            Assert.Equal(New String() {"song.mp3"}, Rows(form).ToArray())
            ' Sub-item 1 holds the volume name and sub-item 3 the path without its drive letter.
            Assert.Equal("DATA", form.ListView.Items(0).SubItems(1).Text)
            Assert.Equal("\music", form.ListView.Items(0).SubItems(3).Text)
            Assert.Equal("0個のフォルダ 1個のファイル", form.ToolStripStatusLabel1.Text)
            ' The word is put at the top of the combo box's history.
            Assert.Equal("SONG", form.cbQueryWord.Items(0))

            ' With the check box the broken BACKUP is searched too; the excluded ARCHIVE never is.
            form.cbIncludeBrokenDrive.Checked = True
            ' The word is a regular expression: | joins two patterns, and ^music$ matches only the
            ' folder named exactly music. ARCHIVE's song.wav would match song but stays out.
            form.cbQueryWord.Text = "song|^music$"
            form.btnQuery.PerformClick()
            ' The new search replaces the previous child instead of adding a second one.
            Assert.Equal(1, nodeLatest.Nodes.Count)
            Assert.Equal("song|^music$", nodeLatest.Nodes(0).Text)
            Assert.Equal(New String() {"music", "song.mp3", "song.mp3"}, Rows(form).ToArray())
            ' The names are sorted here because the test fixes no row order across drives.
            Assert.Equal(New String() {"BACKUP", "DATA", "DATA"},
                         form.ListView.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(1).Text).OrderBy(Function(t) t).ToArray())
            Assert.Equal("1個のフォルダ 2個のファイル", form.ToolStripStatusLabel1.Text)
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub EmptyWordGivesAHintAndBadPatternAMessage()
        Dim form As Manager = StartManager(Catalogs.Version2)
        Try
            Dim strMessage As String = Nothing
            ' A word made only of spaces counts as empty.
            form.cbQueryWord.Text = "  "
            OnMessageBox(DialogResult.OK, Sub(s) strMessage = s)
            form.btnQuery.PerformClick()
            Assert.Equal("検索語を入力してください。", strMessage)

            strMessage = Nothing
            ' An unbalanced parenthesis is not a valid pattern, so a message is shown and no
            ' search node is added.
            form.cbQueryWord.Text = "song("
            OnMessageBox(DialogResult.OK, Sub(s) strMessage = s)
            form.btnQuery.PerformClick()
            Assert.NotNull(strMessage)
            Assert.Equal(0, form.TreeView.Nodes(1).Nodes.Count)
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub CommandsThatNeedAnAttachedDriveSayWhy()
        Dim form As Manager = StartManager(Catalogs.Version2)
        Try
            ' No drive letter here: the add-drive menu stays empty, also after a device change.
            Assert.Equal(0, form.AddDriveToolStripMenuItem.DropDownItems.Count)
            ' The window message only sets g_bDeviceChange; the flag is cleared on the next idle,
            ' so the handling waits until then.
            CallPrivate(form, "WndProc", Message.Create(form.Handle, &H219, New IntPtr(&H8000), IntPtr.Zero))
            Assert.True(CBool(GetPrivate(form, "g_bDeviceChange")))
            Application.RaiseIdle(EventArgs.Empty)
            Assert.False(CBool(GetPrivate(form, "g_bDeviceChange")))

            Dim strMessage As String = Nothing
            ' Row 2 is DATA, whose recorded drive letter is E:, but no such drive is attached
            ' here.
            form.ListView.Items(2).Selected = True
            OnMessageBox(DialogResult.OK, Sub(s) strMessage = s)
            form.LvToolStripMenuItemStartExplorer.PerformClick()
            Assert.Equal("ドライブがマウントされていません。", strMessage)

            form.TreeView.SelectedNode = Child(form.TreeView.Nodes(0), "DATA")
            Dim item As ListViewItem = form.ListView.Items(3)
            OnMessageBox(DialogResult.OK, Sub(s) strMessage = s)
            ' Row 3 of DATA's name-ordered list is readme.txt; starting it fails because the drive
            ' is not there.
            CallPrivate(form.ListView, "OnMouseDoubleClick", New MouseEventArgs(MouseButtons.Left, 2, Center(item.Bounds).X, Center(item.Bounds).Y, 0))
            Assert.StartsWith("起動に失敗しました。", strMessage)
        Finally
            form.Close()
        End Try
    End Sub

End Class
