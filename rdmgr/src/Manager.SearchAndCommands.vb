' Handles the manager form's search, duplicate-size detection, tree and list context menus,
' external program definitions, plugins and help menus, all over an in-memory tree of drives,
' folders and files under TreeView.Nodes(0). A search word flows from the combo box into
' QueryStart, which checks that it parses as a regex and then creates or reuses a query node
' holding a cTreeQuery. QueryFiles then walks the drive tree recursively and appends a
' cTreeQueryItem for each matching folder or file, stamped with its drive's volume data from
' GetDriveInfo. The context-menu handlers act on g_tvNodeFocus, and they set g_bUpdate after each
' change to favorite folders, saved queries or program definitions.
Imports System.IO
Imports Plugin

Partial Public Class Manager
    Inherits System.Windows.Forms.Form
    Implements IPluginHost

    ''' <summary>
    ''' Plugin instances matched by name against the plugin combo box when the run button is
    ''' clicked.
    ''' </summary>
    Private plugins As IPlugin()

    ''' <summary>
    ''' Values line up with the Win32 GetDriveType return codes, from 0 for an undeterminable drive
    ''' up to 6 for a RAM disk.
    ''' </summary>
    Private Enum DriveType
        Unknown = 0
        NoRootDir = 1
        Removable = 2
        Fixed = 3
        Remote = 4
        CDROM = 5
        RAMDisk = 6
    End Enum

    ''' <summary>
    ''' Field layout of the Win32 DEV_BROADCAST_HDR header that comes with device-change
    ''' notifications: size, device type, reserved.
    ''' </summary>
    Private Structure PDEV_BROADCAST_HDR
        Public dbch_size As Integer
        Public dbch_devicetype As Integer
        Public dbch_reserved As Integer
    End Structure

    ''' <summary>
    ''' Field layout of the Win32 DEV_BROADCAST_VOLUME record; in the unit mask, bit 0 stands for
    ''' drive A, bit 1 for B, and so on.
    ''' </summary>
    Private Structure PDEV_BROADCAST_VOLUME
        Public dbcv_size As Integer
        Public dbcv_devicetype As Integer
        Public dbcv_reserved As Integer
        Public dbcv_unitmask As Integer
        Public dbcv_flags As Int16
    End Structure

    ''' <summary>
    ''' Default label for a new favorites folder, used both as the node text and as the
    ''' cTreeQueryFolder name.
    ''' </summary>
    Private Const TV_NAME_NEW_QUERYFOLDER As String = "新しいお気に入りフォルダ"
    Private Const SOFTLAB_URL As String = "http://www.toolsite.example/lab.aspx"

    Private Sub btnQuery_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnQuery.Click

        Dim strQueryWord As String
        Dim bFind As Boolean

        strQueryWord = Me.cbQueryWord.Text
        ' Text made only of spaces also counts as empty here, although the untrimmed text is what
        ' gets searched and stored in the history.
        If strQueryWord.Trim.Length = 0 Then 'stQueryWord が未入力の場合
            'ボタンをクリックしても何もしない
            MsgBox("検索語を入力してください。", MsgBoxStyle.Information, "ヒント")
            Exit Sub
        End If

        'Tree の表示をきれいにする
        If Me.TreeView.SelectedNode IsNot Nothing Then
            ' Puts the selected node back to the tree's own background, in case an earlier
            ' highlight was left on it.
            Me.TreeView.SelectedNode.BackColor = Me.TreeView.BackColor
        End If

        '検索結果はいったんすべて消す
        Me.g_tvNodeQueryRootTemp.Nodes.Clear()

        ' The temporary root was just cleared, so it only ever holds the latest search.
        ' AddToFavoriteFolder_Click reads that search as Nodes(0).
        QueryStart(strQueryWord, Me.g_tvNodeQueryRootTemp)
        '検索コンボに「検索使用文字列」を登録
        bFind = False
        ' Each search word is put into the combo history once; a new word goes in at index 0, so
        ' the latest search appears first.
        For Each strWord As String In Me.cbQueryWord.Items
            If strWord = Me.cbQueryWord.Text Then
                bFind = True
                Exit For
            End If
        Next
        '登録されていない場合、新規追加
        If bFind = False Then Me.cbQueryWord.Items.Insert(0, Me.cbQueryWord.Text)
        ' Focus moves to the tree, where QueryStart has just selected the new query node.
        Me.TreeView.Focus()

    End Sub

    ''' <summary>
    ''' Returns True only when a new query node is created; the re-search path and the "No" answer
    ''' leave through Exit Function, so the result stays at its default False.
    ''' </summary>
    Private Function QueryStart(ByVal strQueryText As String, ByVal tvNodeRegistRoot As TreeNode) As Boolean

        '検索語を元に検索を開始する
        '正規表現の書式チェックも含めて行う

        Dim tvNodeQuery As TreeNode

        ' The regex is built once only to catch syntax errors, so that
        ' MatchStringsByRegularExpression can later build the same pattern without a Try.
        Try
            Dim regex As System.Text.RegularExpressions.Regex = _
                New System.Text.RegularExpressions.Regex(strQueryText, System.Text.RegularExpressions.RegexOptions.IgnoreCase)
            '正規表現として解釈できるか、判定してみる
            '正規表現のエラーはここでおきる
        Catch ex As Exception
            MsgBox(ex.Message)
            Return False
        End Try

        'tvNodeRoot のサブノードを走査し既存の検索文字列があるか検索
        tvNodeQuery = Nothing
        ' Matching is case-insensitive under the current culture, so "Foo" and "foo" count as the
        ' same saved query.
        For Each tvNodeCurrent As TreeNode In tvNodeRegistRoot.Nodes
            'ノードのテキストの文字列比較を行う　Compare は -1, 0, 1 を返す
            If String.Compare(tvNodeCurrent.Text, strQueryText, StringComparison.CurrentCultureIgnoreCase) = 0 Then

                '文字列が一致している場合・・・再検索ルート通過
                If MsgBox("同じ検索文字列があります。再検索しますか？", MsgBoxStyle.YesNo) = MsgBoxResult.No Then Exit Function

                ' Re-searching reuses the existing cTreeQuery in place, clearing its results and
                ' restamping its date, so the node and its place in the tree stay put.
                Dim tQuery As cTreeQuery = DirectCast(tvNodeCurrent.Tag, cTreeQuery)

                'リストをクリア
                tQuery.QueryList.Clear()

                '検索設定
                tQuery.QueryDate = Now

                '検索ルート通過　検索
                QueryFiles(tQuery.QueryText, tvNodeCurrent, Me.TreeView.Nodes(0))

                '検索結果を表示中なら更新
                If tvNodeCurrent Is Me.TreeView.SelectedNode Then DisplayQueryFiles(tvNodeCurrent)

                Exit Function
            End If
        Next

        '一致する検索文字列が無ければ新規作成ノード作成ルート通過

        Dim qObj As cTreeQuery = New cTreeQuery(strQueryText)
        ' A new query node shows the query text as its label and carries the cTreeQuery in Tag;
        ' its child items are never tree nodes, because results live in QueryList.
        tvNodeQuery = tvNodeRegistRoot.Nodes.Add(qObj.QueryText)
        tvNodeQuery.Tag = qObj
        tvNodeQuery.ImageIndex = TvImg.QUERY_WORD
        tvNodeQuery.SelectedImageIndex = TvImg.QUERY_WORD

        '検索ルート通過
        QueryFiles(strQueryText, tvNodeQuery, Me.TreeView.Nodes(0))

        tvNodeRegistRoot.Expand()
        Me.TreeView.SelectedNode = tvNodeQuery

        Return True

    End Function

    ''' <summary>
    ''' Depth-first walk of every node under tvNodeParent, adding matches to the cTreeQuery in
    ''' tvNodeQuery.Tag. The top-level call starts at Nodes(0), so the children it meets first are
    ''' drive nodes. It always returns True.
    ''' </summary>
    Private Function QueryFiles(ByVal QueryText As String, ByVal tvNodeQuery As TreeNode, _
                                ByVal tvNodeParent As TreeNode) As Boolean

        Dim bQuery As Boolean = True

        ' bQuery is reset for each node, so a skipped drive does not carry its skip over to the
        ' next sibling.
        For Each tvNodeCurrent As TreeNode In tvNodeParent.Nodes

            bQuery = True

            If TypeOf tvNodeCurrent.Tag Is cTreeDrive Then
                Dim driveInfo As cTreeDrive = DirectCast(tvNodeCurrent.Tag, cTreeDrive)
                ' A drive is skipped when it is broken and broken drives are not included, or when
                ' it is excluded from search. Only the GoTo gets past bQuery = False. For example,
                ' a broken drive with the checkbox ticked and no exclusion jumps to the label and
                ' is searched.
                If driveInfo.Broken AndAlso Me.cbIncludeBrokenDrive.Checked = False Then
                    ' 切断されたドライブを許可しない
                ElseIf Not driveInfo.ExcludeQuery Then
                    ' 検索除外されたドライブでない
                    GoTo EXIST_QUERY_WORD
                End If
                bQuery = False

EXIST_QUERY_WORD:
            End If

            If bQuery = True Then

                ' Folder names are matched as well as file names, so a search can list folders
                ' too; drive nodes themselves are never matched by name.
                If TypeOf tvNodeCurrent.Tag Is cTreeFolder Then
                    Dim tFolder As cTreeFolder = DirectCast(tvNodeCurrent.Tag, cTreeFolder)
                    'マッチング スタートメソッドの中の正規表現のエラーチェックで例外はなくなってるはず
                    If MatchStringsByRegularExpression(QueryText, tFolder.FolderName) Then

                        'マッチする場合はリストに追加してゆく
                        Dim tQuery As cTreeQuery = DirectCast(tvNodeQuery.Tag, cTreeQuery)
                        Dim tQueryItem As cTreeQueryItem = New cTreeQueryItem(tvNodeCurrent)
                        ' Volume name and number are copied onto each result item, so the result
                        ' list can still show which volume a hit came from.
                        Dim driveInfo As cTreeDrive = GetDriveInfo(tvNodeCurrent)
                        tQueryItem.VolumeName = driveInfo.VolumeName
                        tQueryItem.VolumeNumber = driveInfo.VolumeNumber
                        tQuery.QueryList.Add(tQueryItem)
                    End If
                End If

                '再帰処理
                QueryFiles(QueryText, tvNodeQuery, tvNodeCurrent)

                'ファイルの検索
                Dim Files As List(Of cTreeFile)
                ' The Tag is taken to be a cTreeDrive or a cTreeFolder; any other Tag type under
                ' the computer node would fail this cast.
                If TypeOf tvNodeCurrent.Tag Is cTreeDrive Then
                    Files = DirectCast(tvNodeCurrent.Tag, cTreeDrive).ListFiles
                Else
                    Files = DirectCast(tvNodeCurrent.Tag, cTreeFolder).ListFiles
                End If
                For Each tFileInfo As cTreeFile In Files
                    If MatchStringsByRegularExpression(QueryText, tFileInfo.FileName) Then
                        'マッチする場合はリストに追加してゆく
                        Dim tQuery As cTreeQuery = DirectCast(tvNodeQuery.Tag, cTreeQuery)
                        Dim tQueryItem As cTreeQueryItem = New cTreeQueryItem(tFileInfo)
                        Dim driveInfo As cTreeDrive = GetDriveInfo(tvNodeCurrent)
                        tQueryItem.VolumeName = driveInfo.VolumeName
                        tQueryItem.VolumeNumber = driveInfo.VolumeNumber
                        tQuery.QueryList.Add(tQueryItem)
                    End If
                Next

            End If

            ' Lets the form repaint and handle input during a long walk over large trees; it runs
            ' once per visited node.
            My.Application.DoEvents()

        Next

        Return True

    End Function

    ''' <summary>
    ''' Builds a fresh case-insensitive Regex for each call and reports whether the pattern occurs
    ''' anywhere in strSource, so "txt" matches "a.txt.bak" unless anchors are used.
    ''' </summary>
    Private Function MatchStringsByRegularExpression(ByVal strExpression As String, ByVal strSource As String) As Boolean

        '<< 本処理前にあらかじめ正規表現の記述が正しいかチェックされているべき >>
        Dim regex As System.Text.RegularExpressions.Regex = _
            New System.Text.RegularExpressions.Regex(strExpression, System.Text.RegularExpressions.RegexOptions.IgnoreCase)

        Dim m As System.Text.RegularExpressions.Match = regex.Match(strSource)

        Return m.Success

    End Function

    ''' <summary>
    ''' Finds the drive that owns a node: a drive node returns itself, and otherwise the walk climbs
    ''' through the parents until a Tag holding a cTreeDrive turns up.
    ''' </summary>
    Private Function GetDriveInfo(ByVal tvNodeCurrent As TreeNode) As cTreeDrive

        Dim NodeTemp As TreeNode

        If TypeOf tvNodeCurrent.Tag Is cTreeDrive Then Return DirectCast(tvNodeCurrent.Tag, cTreeDrive)

        NodeTemp = tvNodeCurrent.Parent
        '親ノードによってたぐってゆき、（TreeView.Nodes(0) ="Computer"）ノードの子であり、cTreeDrive を持っているノードを見つける
        Do Until TypeOf NodeTemp.Tag Is cTreeDrive

            '階層の親ノードが見つかることなくルートに戻った
            If NodeTemp.Parent Is Me.TreeView.Nodes(0) Then Return Nothing

            '目的のノードが見つかるかルートに戻るまで繰り返す
            NodeTemp = NodeTemp.Parent
        Loop

        Return DirectCast(NodeTemp.Tag, cTreeDrive)

    End Function

    ''' <summary>
    ''' Overload that looks up a drive node by volume number among the children of the computer
    ''' node. Each child's Tag is cast to cTreeDrive, and the first one with an equal VolumeNumber
    ''' string wins.
    ''' </summary>
    Private Function GetDriveInfo(ByVal tvComputerNode As TreeNode, ByVal VolumeNumber As String) As TreeNode
        '既存のドライブノード一覧を検索して該当ドライブがあればそのノードを返す

        For Each tvNodeCurrent As TreeNode In tvComputerNode.Nodes

            Dim driveInfoStored As cTreeDrive = DirectCast(tvNodeCurrent.Tag, cTreeDrive)
            If driveInfoStored.VolumeNumber = VolumeNumber Then
                Return tvNodeCurrent
            End If

        Next

        '該当するノード発見できずの場合nothing
        Return Nothing

    End Function

    ''' <summary>
    ''' Keeps only the result rows that share a file size with at least one other row, colors each
    ''' run of equal sizes, and counts how many such runs there are.
    ''' </summary>
    Private Sub btnSizeCompare_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles btnSizeCompare.Click

        If Me.TreeView.SelectedNode Is Nothing Then
            Me.ToolStripStatusLabel1.Text = "ツリーノードが選択されていません"
            Exit Sub
        End If

        If Not TypeOf Me.TreeView.SelectedNode.Tag Is cTreeQuery Then
            MsgBox("サイズ比較は検索結果に対してのみ有効です。", MsgBoxStyle.Information, "ガイド")
            Exit Sub
        End If

        ' Column 4 of the result list holds the size; the sorter compares it numerically in
        ' ascending order, so equal sizes end up next to each other.
        Dim COL_SIZE As Integer = 4

        Dim _Compare As New ListViewItemComparer(COL_SIZE)

        '現在のListView上のItemをSize順でソートする
        _Compare.Direction = ListViewSortConst.LV_COMPARER_ASC
        _Compare.Type = ListViewSortConst.LV_COMPARER_NUMERIC
        ' Assigning a sorter sorts the items at once; clearing it right after leaves them in that
        ' order without sorting again as rows are removed below.
        Me.ListView.ListViewItemSorter = _Compare

        'ListView.ListViewItemSorter に Nothing を指定することでイベントを有効にする
        Me.ListView.ListViewItemSorter = Nothing

        'Lisvviewのバックカラーを交互に変える
        Dim listLvItemsDelete As New List(Of ListViewItem)
        Dim clrDiffItemBackColor As Color
        clrDiffItemBackColor = Color.LightSkyBlue

        Dim lvItemBak As ListViewItem = Nothing
        ' Starting at -1 means the first row never counts as a repeat of a previous size.
        Dim numLvItemSizeBefore As Long = -1
        Dim bSameSizeBefore As Boolean = False
        Dim bItemNeedsDeleting As Boolean = False
        Dim lnGroupNum As Integer = 0
        ' Example with sizes 10,10,20,30,30,30: the pair of 10s starts group 1 in green, and 20 is
        ' marked for deletion once the next 30 differs from it. The three 30s form group 2 in sky
        ' blue. The result is 5 rows kept, 1 removed and 2 groups reported.
        For Each lvItem As ListViewItem In Me.ListView.Items
            Dim lvItemSize As Long = 0
            ' A size that is not numeric is treated as 0, so all such rows fall together as one
            ' group of size 0.
            If IsNumeric(lvItem.SubItems(COL_SIZE).Text) Then
                lvItemSize = CLng(lvItem.SubItems(COL_SIZE).Text)
            End If

            If numLvItemSizeBefore = lvItemSize Then

                bItemNeedsDeleting = False

                ' The group counter and the color change only on the first repeat of a run; later
                ' rows of the same run reuse the color and repaint lvItemBak, the run's first row.
                If Not bSameSizeBefore Then
                    lnGroupNum += 1
                    '新しいグループなのでバックカラーを切り替える
                    If clrDiffItemBackColor = Color.LightSkyBlue Then
                        clrDiffItemBackColor = Color.LightGreen
                    Else
                        clrDiffItemBackColor = Color.LightSkyBlue
                    End If
                    bSameSizeBefore = True
                End If

                lvItemBak.BackColor = clrDiffItemBackColor
                lvItem.BackColor = clrDiffItemBackColor
            Else
                ' A row is queued for removal only once the next size proves it had no twin, so
                ' deletion happens after the loop and does not disturb the enumeration.
                If bItemNeedsDeleting Then
                    listLvItemsDelete.Add(lvItemBak)
                End If
                bSameSizeBefore = False
                bItemNeedsDeleting = True
                numLvItemSizeBefore = lvItemSize
                lvItemBak = lvItem
            End If
        Next

        ' Handles the last row, which has no following row to settle whether it stands alone.
        If bItemNeedsDeleting Then
            listLvItemsDelete.Add(lvItemBak)
        End If

        'ListView から要素を削除
        For Each LvItem As ListViewItem In listLvItemsDelete
            LvItem.Remove()
        Next

        If lnGroupNum > 0 Then
            Me.ToolStripStatusLabel1.Text = CStr(lnGroupNum) & "個のグループが重複しています"
        Else
            Me.ToolStripStatusLabel1.Text = "重複するグループはありません"
        End If

    End Sub

    Private Sub btnRunPlugin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRunPlugin.Click

        ' Runs the first plugin whose Name equals the combo text; if none matches, nothing
        ' happens.
        For Each p As IPlugin In plugins
            If cbxPlugins.Text = p.Name Then
                p.Run()
                Exit Sub
            End If
        Next

    End Sub

#Region "ListView コンテキストメニュー"

    Private Sub LvToolStripMenuItemNameCopy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LvToolStripMenuItemNameCopy.Click

        ' Copies the text of the first selected row only, even when several rows are selected.
        Clipboard.SetText(Me.ListView.SelectedItems(0).Text)

    End Sub

    ''' <summary>
    ''' Works out a folder path for the selected row, depending on which kind of list is shown, and
    ''' opens it in Explorer; the "/e," switch opens Explorer with its folder pane.
    ''' </summary>
    Private Sub LvToolStripMenuItemStartExplorer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LvToolStripMenuItemStartExplorer.Click

        'ListView で選択中のアイテムを探す
        'ListView.SelectedItems.Count > 0 でなければこのメニューは表示されない
        Dim LvItem As ListViewItem = Me.ListView.SelectedItems(0)

        If LvItem Is Nothing Then Exit Sub

        Dim strFolderPath As String
        Dim strNotMounted As String = "ドライブがマウントされていません。"

        Dim LvItemInfo As cLvItem

        ' In the drive list, each row's cLvItem points to a drive node, so the drive root is
        ' opened.
        If Me.g_ListViewType = ListViewType.Drives Then

            LvItemInfo = DirectCast(LvItem.Tag, cLvItem)
            Dim driveInfo As cTreeDrive = DirectCast(LvItemInfo.tvNodeParent.Tag, cTreeDrive)

            If driveInfo.Mount = False Then
                MsgBox(strNotMounted, MsgBoxStyle.Exclamation, "エラー")
                Exit Sub
            End If

            strFolderPath = driveInfo.DriveLetter & "\"

        ElseIf LvItem.Tag IsNot Nothing Then

            ' Rows with a cLvItem tag in other views point to folder nodes; the folder's owning
            ' drive must be mounted before its full path is opened.
            LvItemInfo = DirectCast(LvItem.Tag, cLvItem)

            '選択したフォルダのツリー上の親ノートとなるドライブを検索
            Dim tvFolderNode As TreeNode = LvItemInfo.tvNodeParent
            Dim driveInfo As cTreeDrive = GetDriveInfo(tvFolderNode)
            '見つからない　＝　Broken な USBデバイス　のためマウントされていない
            If driveInfo.Mount = False Then
                MsgBox(strNotMounted, MsgBoxStyle.Exclamation, "エラー")
                Exit Sub
            End If

            Dim tFolder As cTreeFolder = DirectCast(tvFolderNode.Tag, cTreeFolder)

            strFolderPath = tFolder.FolderFullName

        Else

            ' Untagged result rows carry their location in text: column 2 holds the drive part and
            ' column 3 the rest of the path. An empty column 2 is taken to mean the drive is not
            ' mounted.
            If Me.g_ListViewType = ListViewType.QueryItems Then
                If LvItem.SubItems(2).Text.Length = 0 Then
                    MsgBox(strNotMounted, MsgBoxStyle.Exclamation, "エラー")
                    Exit Sub
                End If
                strFolderPath = LvItem.SubItems(2).Text & LvItem.SubItems(3).Text

            End If

            ' For file rows the path comes from the tree node being shown rather than from the
            ' row, so the row's own folder is opened.
            If Me.g_ListViewType = ListViewType.FoldersAndFiles Then

                Dim Drive As cTreeDrive = GetDriveInfo(Me.TreeView.SelectedNode)

                Dim tvNodeCurrent As TreeNode = Me.TreeView.SelectedNode

                If Drive.Mount = False Then
                    MsgBox(strNotMounted, MsgBoxStyle.Exclamation, "エラー")
                    Exit Sub
                End If


                'cTreeQuery のファイル検索の場合　ドライブルートが表示される
                If TypeOf tvNodeCurrent.Tag Is cTreeDrive Then
                    strFolderPath = Drive.DriveLetter
                Else
                    Dim tFolder As cTreeFolder = DirectCast(tvNodeCurrent.Tag, cTreeFolder)
                    strFolderPath = tFolder.FolderFullName
                End If

                ' A two-character path such as "X:" becomes "X:\", so Explorer opens the drive
                ' root.
                If strFolderPath.Length = 2 Then strFolderPath = strFolderPath & "\"

            End If

        End If

        Try
            Process.Start("EXPLORER.EXE", "/e," & strFolderPath)
        Catch ex As Exception
            MsgBox("起動に失敗しました。" & vbCrLf & strFolderPath)
        End Try

    End Sub

#End Region

#Region "コンテキストメニュー TreeView 検索語フォルダーノード"

    Private Sub ToolStripMenuMakeNewFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuMakeNewFolder.Click

        ' Adds a new empty favorites folder under the query root and immediately puts its label
        ' into edit mode so the user can rename it.
        Dim tFolder As cTreeQueryFolder = New cTreeQueryFolder(TV_NAME_NEW_QUERYFOLDER)

        'フォルダーの作成
        Dim tvNodeQueryFolder As TreeNode = Me.g_tvNodeQueryRoot.Nodes.Add(TV_NAME_NEW_QUERYFOLDER)
        tvNodeQueryFolder.Tag = tFolder
        g_tvNodeQueryRoot.Expand()

        'テキストの編集に入る
        tvNodeQueryFolder.BeginEdit()
        Me.g_bUpdate = True

    End Sub

    ''' <summary>
    ''' Clears the highlight on g_tvNodeFocus by restoring the tree's default colors once the
    ''' query-root menu closes, whether or not an item was chosen.
    ''' </summary>
    Private Sub TvContextMenuStripQueryRoot_Closed(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripDropDownClosedEventArgs) Handles TvContextMenuStripQueryRoot.Closed

        'ここでいうDropDown これからドロップダウンするであろうメニュー（子ロードされていなくてもOK）
        'なので呼ばれるタイミングは null 参照を避けるため最初にメニューが子メニューを持ってからである　よってここではnullによる停止を考えなくてOK
        'マウスカーソルの移動に関わらず　ドロップダウンが発生し、それを閉じた際も発生するのでなんらかのアイテム操作を行いfocusNodeを必ずクリアするべき
        Me.g_tvNodeFocus.BackColor = Me.TreeView.BackColor
        Me.g_tvNodeFocus.ForeColor = Me.TreeView.ForeColor

    End Sub

    Private Sub ToolStripMenuDeleteQueryFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuDeleteQueryFolder.Click

        If MsgBox("削除しますが、よろしいですか？", MsgBoxStyle.OkCancel Or MsgBoxStyle.Question, "検索語フォルダの削除") = MsgBoxResult.Cancel Then
            Exit Sub
        End If

        ' When the parent of the folder is the node on display, the list is showing that folder as
        ' a row, so the first row with the same text is removed as well.
        If Me.g_tvNodeFocus.Parent Is Me.TreeView.SelectedNode Then
            'アクティブな状態なら　Listview も確認
            For Each lvItem As ListViewItem In Me.ListView.Items
                If Me.g_tvNodeFocus.Text = lvItem.Text Then
                    lvItem.Remove()
                    Exit For
                End If
            Next
        End If

        Me.g_tvNodeFocus.Remove()
        Me.g_bUpdate = True

    End Sub

    Private Sub ToolStripMenuQueryFolderQueryAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuQueryFolderQueryAll.Click

        '検索語フォルダーに登録されているすべての検索語を検索し直す

        Me.ToolStripStatusLabel1.Text = "更新中..."

        ' Each child of a favorites folder is expected to be a query node whose Tag holds a
        ' cTreeQuery.
        For Each tvNodeQuery As TreeNode In Me.g_tvNodeFocus.Nodes

            Dim tQuery As cTreeQuery = DirectCast(tvNodeQuery.Tag, cTreeQuery)
            tQuery.QueryList.Clear()

            '検索設定
            tQuery.QueryDate = Now

            '検索ルート通過　検索
            QueryFiles(tQuery.QueryText, tvNodeQuery, Me.TreeView.Nodes(0))

        Next
        Me.g_bUpdate = True

        Me.ToolStripStatusLabel1.Text = "更新完了"

        ' Assigning the node that is already selected does not change the selection, so that case
        ' redraws the folder view directly.
        If Me.g_tvNodeFocus Is Me.TreeView.SelectedNode Then
            DisplayQueryFolder(Me.g_tvNodeFocus)
        Else
            Me.TreeView.SelectedNode = Me.g_tvNodeFocus
        End If

    End Sub

    Private Sub TvContextMenuStripQueryFolder_Closed(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripDropDownClosedEventArgs) Handles TvContextMenuStripQueryFolder.Closed

        Me.g_tvNodeFocus.BackColor = Me.TreeView.BackColor
        Me.g_tvNodeFocus.ForeColor = Me.TreeView.ForeColor

    End Sub

    ''' <summary>
    ''' The submenu is rebuilt on each opening, so it always lists the current favorite folders;
    ''' each item keeps its folder node in Tag for the click handler.
    ''' </summary>
    Private Sub ToolStripMenuAddToFavorites_DropDownOpening(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuAddToFavorites.DropDownOpening

        Me.ToolStripMenuAddToFavorites.DropDownItems.Clear()

        For Each tvNodeFav As TreeNode In Me.g_tvNodeQueryRoot.Nodes

            Dim tsFav As ToolStripMenuItem
            tsFav = New ToolStripMenuItem(tvNodeFav.Text, Nothing, AddressOf AddToFavoriteFolder_Click)
            tsFav.Tag = tvNodeFav
            Me.ToolStripMenuAddToFavorites.DropDownItems.Add(tsFav)

        Next

    End Sub

    Private Sub AddToFavoriteFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim tsMenuItem As ToolStripMenuItem = DirectCast(sender, ToolStripMenuItem)
        Dim tvNodeFav As TreeNode = DirectCast(tsMenuItem.Tag, TreeNode)

        ' Runs the latest search again under the chosen folder, using the query text of the
        ' temporary root's only node, rather than moving that node. g_bUpdate is set only when a
        ' new node is created.
        If QueryStart(Me.g_tvNodeQueryRootTemp.Nodes(0).Text, tvNodeFav) Then Me.g_bUpdate = True

    End Sub

#End Region

#Region "コンテキストメニュー TreeView 検索ノード"

    ''' <summary>
    ''' Re-runs the right-clicked query over the whole drive tree, replacing its old results and
    ''' date.
    ''' </summary>
    Private Sub ToolStripMenuUpdateQuery_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuUpdateQuery.Click

        Dim Query As cTreeQuery = DirectCast(g_tvNodeFocus.Tag, cTreeQuery)
        Query.QueryList.Clear()

        Query.QueryDate = Now

        QueryFiles(Query.QueryText, Me.g_tvNodeFocus, Me.TreeView.Nodes(0))
        Me.g_bUpdate = True

        If Me.g_tvNodeFocus Is Me.TreeView.SelectedNode Then
            DisplayQueryFiles(Me.g_tvNodeFocus)
        Else
            Me.TreeView.SelectedNode = Me.g_tvNodeFocus
        End If

    End Sub

    Private Sub ToolStripMenuDeleteQuery_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuDeleteQuery.Click

        If MsgBox("削除しますが、よろしいですか？", MsgBoxStyle.OkCancel Or MsgBoxStyle.Question, "検索語の削除") = MsgBoxResult.Cancel Then
            Exit Sub
        End If

        ' Same rule as for folders: if the parent is on display, the matching row is removed so
        ' the list does not show a deleted query.
        If Me.g_tvNodeFocus.Parent Is Me.TreeView.SelectedNode Then
            'アクティブな状態なら　Listview も確認
            For Each lvItem As ListViewItem In Me.ListView.Items
                If Me.g_tvNodeFocus.Text = lvItem.Text Then
                    lvItem.Remove()
                    Exit For
                End If
            Next
        End If

        Me.g_tvNodeFocus.Remove()
        Me.g_bUpdate = True

    End Sub

    Private Sub TvContextMenuStripQuery_Closed(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripDropDownClosedEventArgs) Handles TvContextMenuStripQuery.Closed

        Me.g_tvNodeFocus.BackColor = Me.TreeView.BackColor
        Me.g_tvNodeFocus.ForeColor = Me.TreeView.ForeColor

    End Sub

#End Region

#Region "コンテキストメニュー ListView 外部プログラムルートノード"

    Private Sub ToolStripMenuExtProgAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuExtProgAdd.Click

        ' A dialog built with Nothing starts empty for a new definition; the program is added to
        ' the root list only if the user confirms with OK.
        Dim dlg As frmExtProgEditDlg = New frmExtProgEditDlg(Nothing)
        If dlg.ShowDialog(Me) = DialogResult.OK Then
            Dim program As cTreeExtProgram = New cTreeExtProgram(dlg.txbName.Text)
            Dim tProgRoot As cTreeExtProgRoot = DirectCast(g_tvNodeExtProgRoot.Tag, cTreeExtProgRoot)
            tProgRoot.m_listPrograms.Add(program)
            SaveExtProgSettingDlgValue(dlg, program)
            ' If the program list is already on display, the new row is added directly; otherwise
            ' selecting the root is left to show the updated list.
            If Me.TreeView.SelectedNode Is Me.g_tvNodeExtProgRoot Then
                AddLvItem(program)
            Else
                Me.TreeView.SelectedNode = Me.g_tvNodeExtProgRoot
            End If
            Me.g_bUpdate = True
        End If
        dlg.Dispose()

    End Sub

    ''' <summary>
    ''' Copies every dialog value into the program definition. The query word and parameter lists
    ''' are cleared first, so editing replaces them instead of adding to them. ProgramKind is the
    ''' combo index, which is -1 when nothing is chosen.
    ''' </summary>
    Public Sub SaveExtProgSettingDlgValue(ByVal ExtProgSettingDlg As frmExtProgEditDlg, ByVal Program As cTreeExtProgram)

        Program.Name = ExtProgSettingDlg.txbName.Text
        Program.QueryFolderName = ExtProgSettingDlg.cmbQueryFolder.Text
        Program.OutPutXmlFile = ExtProgSettingDlg.txbXmlFile.Text

        Program.MountDriveOnly = ExtProgSettingDlg.cbMountDriveOnly.Checked
        Program.IncludeExDrive = ExtProgSettingDlg.cbIncludeExDrive.Checked

        Program.ProgramKind = ExtProgSettingDlg.cmbProgKind.SelectedIndex
        Program.Program = ExtProgSettingDlg.txbProgram.Text
        Program.DisplayWindow = ExtProgSettingDlg.cbDisplayWindow.Checked

        Program.m_listStrQueryWord.Clear()
        For Each strQueryWord As String In ExtProgSettingDlg.lbxQueryWord.Items
            Program.m_listStrQueryWord.Add(strQueryWord)
        Next

        Program.m_listParams.Clear()
        For Each ListViewItem As ListViewItem In ExtProgSettingDlg.ListViewParam.Items
            Program.m_listParams.Add(New cProgramParam(ListViewItem))
        Next

    End Sub

    Private Sub ToolStripMenuExtProgEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuExtProgEdit.Click

        If Me.ListView.SelectedItems.Count = 0 Then Exit Sub

        Dim lvItem As ListViewItem = Me.ListView.SelectedItems(0)
        Dim program As cTreeExtProgram = DirectCast(lvItem.Tag, cTreeExtProgram)

        Dim dlg As frmExtProgEditDlg = New frmExtProgEditDlg(program)

        If dlg.ShowDialog(Me) = DialogResult.OK Then
            SaveExtProgSettingDlgValue(dlg, program)
            lvItem.Text = program.Name

            Dim strExe As String
            Dim intPos As Integer

            Dim strQuery As String = ""
            ' When the query folder is the "part of a search folder" option, column 1 shows the
            ' chosen words joined by commas, for example "a" and "b" give "a,b"; otherwise it
            ' shows the folder name.
            If dlg.cmbQueryFolder.Text = "(検索フォルダの一部)" Then
                Dim i As Integer
                For i = 0 To program.m_listStrQueryWord.Count - 1
                    If i <> 0 Then
                        strQuery = strQuery & ","
                    End If
                    strQuery = strQuery & program.m_listStrQueryWord(i)
                Next
            Else
                strQuery = dlg.cmbQueryFolder.Text
            End If

            lvItem.SubItems(1).Text = strQuery

            ' Column 2 shows only the file name: "C:\Tools\x.exe" gives "x.exe", and a path
            ' without a backslash (index -1) is kept whole.
            intPos = program.Program.LastIndexOf("\")
            strExe = program.Program.Substring(intPos + 1)
            lvItem.SubItems(2).Text = strExe
            Me.g_bUpdate = True
        End If
        dlg.Dispose()

    End Sub

    Private Sub ToolStripMenuExtProgDel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuExtProgDel.Click

        If Me.ListView.SelectedItems.Count = 0 Then Exit Sub

        If MsgBox("削除しますが、よろしいですか？", MsgBoxStyle.OkCancel Or MsgBoxStyle.Question, "外部プログラム定義の削除") = MsgBoxResult.Cancel Then
            Exit Sub
        End If

        'ListViewと外部プログラム一覧から該当項目を削除
        For Each lvItem As ListViewItem In Me.ListView.SelectedItems
            ' Each selected row's program is taken out of the root list as well as out of the list
            ' view, so both stay in step.
            DirectCast(g_tvNodeExtProgRoot.Tag, cTreeExtProgRoot).m_listPrograms.Remove(DirectCast(lvItem.Tag, cTreeExtProgram))
            lvItem.Remove()
            Me.g_bUpdate = True
        Next

    End Sub

    Private Sub ToolStripMenuExtProgExec_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuExtProgExec.Click

        If Me.ListView.SelectedItems.Count = 0 Then Exit Sub
        ExecExtProgram(Me.ListView.SelectedItems(0))

    End Sub

    Public Function ExecExtProgram(ByVal lvItem As ListViewItem) As Boolean

        Dim program As cTreeExtProgram = DirectCast(lvItem.Tag, cTreeExtProgram)
        ' Running the program is handed to cExecute, along with the favorites root and the
        ' computer node, and its Boolean result is passed on.
        Return cExecute.ExecExtProg(program, Me, Me.g_tvNodeQueryRoot, Me.TreeView.Nodes(0))

    End Function

#End Region

    Private Sub SelectAllToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles SelectAllToolStripMenuItem.Click

        For Each LvItem As ListViewItem In Me.ListView.Items
            ' Selects every row, then moves focus to the list so the selection shows.
            LvItem.Selected = True
        Next
        Me.ListView.Focus()

    End Sub

    Private Sub ToolStripMenuItemOptions_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles ToolStripMenuItemOptions.Click

        Dim dlg As frmEnvironmentDlg = New frmEnvironmentDlg
        If dlg.ShowDialog(Me) = DialogResult.OK Then
            ' Reads the icon display setting back after OK, so the form picks up the new choice
            ' without a restart.
            Me.g_bUseIconImage = My.Settings.DisplayAssociateICON
        End If
        dlg.Dispose()

    End Sub

    Private Sub AboutToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutToolStripMenuItem.Click

        Dim dlg As frmAboutBox = New frmAboutBox
        dlg.ShowDialog(Me)
        dlg.Dispose()

    End Sub

    Private Sub ContentsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles ContentsToolStripMenuItem.Click

        Try
            ' Process.Start with an address hands it to the shell's default handler; if that
            ' fails, the address is shown so the user can open it by hand.
            Process.Start(SOFTLAB_URL)
        Catch ex As Exception
            MsgBox("起動に失敗しました。" & vbCrLf & SOFTLAB_URL)
        End Try

    End Sub

End Class
