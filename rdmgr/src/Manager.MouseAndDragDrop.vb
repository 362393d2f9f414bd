' Handles mouse, focus and drag-and-drop events for the form's TreeView and ListView. In the tree,
' DragOver picks the drop effect and paints the candidate node, DragDrop turns dropped list items
' into query nodes or re-inserts a dragged query or query folder in front of the target, and
' MouseDown/MouseUp choose a context menu by the node's tag type. In the list, ItemDrag starts a
' drag whose payload depends on the current view, while DragOver/DragDrop reorder external
' programs and copy the new order into the program root. Shared state links the handlers:
' g_bIsMouseDownRight carries a right press from MouseDown to MouseUp, and each highlight field is
' paired with the colour it replaced, which every clearing path restores.
Option Explicit On 
Imports System.IO
Imports Plugin

Partial Public Class Manager
    Inherits System.Windows.Forms.Form
    Implements IPluginHost

    '*** フィールド *********************************************************************************************
    'Boolean型のフィールド
    Private g_bIsMouseDownRight As Boolean      '右ボタンが押されたときの状態保持フラグ
    ''' <summary>
    ''' Set on a left press in ListView_MouseDown, together with g_mouseDownPoint, and cleared with
    ''' it in ListView_MouseUp.
    ''' </summary>
    Private g_bIsMouseDownLeft As Boolean       '左ボタンが押されたときの状態保持フラグ

    'Point型のフィールド
    Private g_mouseDownPoint As Point               'マウスが押されたときの座標

    'TreeNode型のフィールド
    Private g_tvNodeQueryRootTemp As TreeNode       '最新の検索 Root

    'ListViewItem 型のフィールド
    Private g_lvItemHighLight As ListViewItem       'ハイライトされているフォルダとファイル
    ''' <summary>
    ''' Holds the first sub-item's back colour from before it was painted Aqua, so the highlight on
    ''' g_lvItemHighLight can be undone exactly.
    ''' </summary>
    Private g_colorPrevLvItemHighLight As Color     'ハイライトされた背景色
    '*** フィールド *********************************************************************************************

#Region "TreeView ドラッグ＆ドロップイベント処理"

    '-------------------------------------------------------------------------------
    ' TreeView_DragOver()
    ' 関数名    : TreeView_DragOver
    ' 機能説明  : TreeView内におけるドラッグ中イベントハンドラ
    ' 返り値    : なし
    '-------------------------------------------------------------------------------
    ''' <summary>
    ''' TreeView 上におけるドラッグ中、
    ''' 知らせるメッセージ（カーソルの形やバルーンヘルプ）を設定します。
    ''' </summary>
    ''' <param name="sender">イベントソース</param>
    ''' <param name="e">イベントデータを格納したオブジェクト</param>
    Private Sub TreeView_DragOver(ByVal sender As System.Object, _
                    ByVal e As System.Windows.Forms.DragEventArgs) Handles TreeView.DragOver

        'マウスカーソルはドロップを示す（変化する）
        If (e.KeyState And 8) = 8 AndAlso (e.AllowedEffect And DragDropEffects.Copy) <> 0 Then
            'CTRLキーが押されている場合 (Copyを許可されている場合)
            e.Effect = DragDropEffects.Copy
        ElseIf (e.AllowedEffect And DragDropEffects.Move) = (DragDropEffects.Move) Then
            'ドラッグ&ドロップ効果として移動を指定(Moveを許可されている場合)
            e.Effect = DragDropEffects.Move
        Else
            'なし
            e.Effect = DragDropEffects.None
        End If

        'ドラッグされているデータの種類をチェックして、
        'TreeNode が含まれている場合はできるオペレーションを設定
        If e.Data.GetDataPresent(GetType(ListView.SelectedListViewItemCollection)) Then
            ' The cursor's first step may leave the effect None when neither Copy nor Move is
            ' allowed. In that case the target is never looked up and the effect stays None.
            If e.Effect <> DragDropEffects.None Then
                'ドロップされたデータを取得する
                Dim tvNodeTarget As TreeNode
                ' DragEventArgs gives screen coordinates, so they are converted to client
                ' coordinates before GetNodeAt. The result is Nothing when the cursor is not over
                ' a node.
                tvNodeTarget = TreeView.GetNodeAt(TreeView.PointToClient(New Point(e.X, e.Y)))

                'Nodeにカーソルがあるとき
                If Not tvNodeTarget Is Nothing Then
                    '「検索パス」「検索ワード」Node
                    If TypeOf tvNodeTarget.Tag Is cTreeQueryFolder OrElse _
                        TypeOf tvNodeTarget.Tag Is cTreeQuery Then
                        'フォルダにドラッグ&ドロップはコピー
                        'ファイルはしない。
                        If g_tvNodeQueryRootTemp.Nodes.Count > 0 AndAlso _
                                tvNodeTarget Is g_tvNodeQueryRootTemp.Nodes(0) Then
                            'ハイライト消去
                            If Not g_tvNodeHighLight Is Nothing Then
                                ' Dropping onto the first child of the temporary query root is
                                ' refused. The previous highlight is restored before returning, so
                                ' no node stays Aqua.
                                g_tvNodeHighLight.BackColor = g_colorPrevTvNodeHighLight
                            End If
                            g_tvNodeHighLight = Nothing
                            e.Effect = DragDropEffects.None
                            Return
                        End If

                        ' Only the first selected item's tag is examined, and it is cast to
                        ' cLvItem. The effect rule below therefore follows the first dragged row
                        ' alone.
                        Dim lviItems As ListView.SelectedListViewItemCollection
                        lviItems = CType(e.Data.GetData(GetType(ListView.SelectedListViewItemCollection)), _
                                            ListView.SelectedListViewItemCollection)
                        Dim _Lvitem As cLvItem
                        _Lvitem = CType(lviItems.Item(0).Tag, cLvItem)
                        ' When the tree node owning the dragged item sits directly under the
                        ' temporary query root, the drop is forced to Copy even without Ctrl.
                        If _Lvitem.tvNodeParent.Parent Is g_tvNodeQueryRootTemp Then
                            'お気に入りの検索からドラッグ&ドロップは
                            'コピーのみ
                            e.Effect = DragDropEffects.Copy
                        ElseIf tvNodeTarget Is Me.TreeView.SelectedNode OrElse _
                            tvNodeTarget.Parent Is Me.TreeView.SelectedNode Then
                            '自フォルダ or 同フォルダ内ドロップは移動
                            e.Effect = DragDropEffects.Move
                        End If
                        'ハイライトを表示する
                        If Not g_tvNodeHighLight Is Nothing Then
                            g_tvNodeHighLight.BackColor = g_colorPrevTvNodeHighLight
                        End If
                        ' The old highlight is restored before the target's colour is saved. If
                        ' the target is already the highlighted node, this saves its real colour
                        ' rather than Aqua, so the next restore does not leave it Aqua.
                        g_colorPrevTvNodeHighLight = tvNodeTarget.BackColor
                        tvNodeTarget.BackColor = Color.Aqua
                        g_tvNodeHighLight = tvNodeTarget
                        Return
                    End If
                End If
                'ハイライト消去
                If Not g_tvNodeHighLight Is Nothing Then
                    g_tvNodeHighLight.BackColor = g_colorPrevTvNodeHighLight
                End If
                g_tvNodeHighLight = Nothing
                e.Effect = DragDropEffects.None
            End If
        ElseIf e.Data.GetDataPresent(GetType(TreeNode)) Then
            ' A dragged TreeNode is only ever accepted as a reorder among siblings. Every other
            ' case falls through to the clearing code below.
            If e.Effect <> DragDropEffects.None Then
                'ドロップされたデータを取得する
                Dim tvNodeTarget As TreeNode
                tvNodeTarget = TreeView.GetNodeAt(TreeView.PointToClient(New Point(e.X, e.Y)))

                'ドラッグされているTreeNodeを取得する
                Dim tvn As TreeNode
                tvn = CType(e.Data.GetData(GetType(TreeNode)), TreeNode)

                'Nodeにカーソルがあるとき
                If Not tvNodeTarget Is Nothing Then
                    '「検索パス」「検索ワード」Node
                    If TypeOf tvNodeTarget.Tag Is cTreeQueryFolder OrElse _
                        TypeOf tvNodeTarget.Tag Is cTreeQuery Then
                        '移動先と移動元は同一フォルダである時、
                        If tvNodeTarget.Parent Is tvn.Parent AndAlso _
                            Not tvNodeTarget Is tvn Then
                            '移動
                            'ハイライトを表示する
                            If Not g_tvNodeHighLight Is Nothing Then
                                g_tvNodeHighLight.BackColor = g_colorPrevTvNodeHighLight
                            End If
                            g_colorPrevTvNodeHighLight = tvNodeTarget.BackColor
                            tvNodeTarget.BackColor = Color.Aqua
                            g_tvNodeHighLight = tvNodeTarget
                            Return
                        End If
                    End If
                End If
                'ハイライト消去
                If Not g_tvNodeHighLight Is Nothing Then
                    g_tvNodeHighLight.BackColor = g_colorPrevTvNodeHighLight
                End If
                g_tvNodeHighLight = Nothing
                e.Effect = DragDropEffects.None
            End If
        Else
            'ハイライト消去
            If Not g_tvNodeHighLight Is Nothing Then
                ' Data in any other format, such as dropped files, is refused and the highlight is
                ' cleared.
                g_tvNodeHighLight.BackColor = g_colorPrevTvNodeHighLight
            End If
            g_tvNodeHighLight = Nothing
            e.Effect = DragDropEffects.None
        End If

    End Sub


    ''' <summary>
    ''' TreeView にドロップ処理
    ''' </summary>
    ''' <param name="sender">イベントソース</param>
    ''' <param name="e">イベントデータを格納したオブジェクト</param>
    Private Sub TreeView_DragDrop(ByVal sender As System.Object, _
                    ByVal e As System.Windows.Forms.DragEventArgs) Handles TreeView.DragDrop

        'ドロップされたデータを取得する
        Dim tvNodeDrop As TreeNode
        ' DragOver leaves the effect None unless the cursor is over a query or query-folder node,
        ' so a drop is only delivered over such a node.
        tvNodeDrop = TreeView.GetNodeAt(TreeView.PointToClient(New Point(e.X, e.Y)))

        '「検索パス」「検索ワード」のみドラッグ&ドロップ版能
        If e.Data.GetDataPresent(GetType(ListView.SelectedListViewItemCollection)) Then
            'TreeNode クラス以外の ListView クラス、TreeView クラスの時
            Dim lviItems As ListView.SelectedListViewItemCollection
            lviItems = CType(e.Data.GetData(GetType(ListView.SelectedListViewItemCollection)), _
                                ListView.SelectedListViewItemCollection)

            ' On a query folder, each selected list item becomes a child query unless a child
            ' already has the same text. The comparison uses the current culture and ignores case,
            ' so "abc" is skipped when "ABC" exists.
            If TypeOf tvNodeDrop.Tag Is cTreeQueryFolder Then
                '「検索パス」Node にドロップされた時、
                '同じ階層にID3タグ検索が存在しない時、Nodeを作成する

                Dim lvi As ListViewItem
                For Each lvi In lviItems
                    Dim bIsExist As Boolean = False
                    '自フォルダ以外の時処理する (同フォルダに移動しない...)
                    If Not tvNodeDrop Is Me.TreeView.SelectedNode Then
                        Dim tvn2 As TreeNode
                        'NewNodeがすでにあるときはしない (0:検索ない 1:検索あり)
                        For Each tvn2 In tvNodeDrop.Nodes
                            If String.Compare(tvn2.Text, lvi.Text, StringComparison.CurrentCultureIgnoreCase) = 0 Then
                                bIsExist = True
                                Exit For
                            End If
                        Next tvn2
                    End If

                    '検索ない時
                    If Not bIsExist Then
                        ' The node text comes from QueryText rather than lvi.Text, so whatever
                        ' cTreeQuery makes of the text is what the tree shows.
                        Dim tvQuery As New cTreeQuery(lvi.Text)
                        'Nodeの追加
                        Dim NewTvNode As TreeNode = tvNodeDrop.Nodes.Add(tvQuery.QueryText)
                        NewTvNode.Tag = tvQuery
                        NewTvNode.ImageIndex = TvImg.QUERY_WORD
                        NewTvNode.SelectedImageIndex = TvImg.QUERY_WORD
                        ' When the folder is the node shown in the list, the new query is also
                        ' appended to the list; AddLvItem gets -1 as the position.
                        If tvNodeDrop Is Me.TreeView.SelectedNode Then
                            'Itemを追加
                            AddLvItem(-1, tvQuery, NewTvNode)
                        End If
                    End If
                Next
            End If
            ' On a query node, the dropped items become siblings inserted in front of the target.
            ' The duplicate check runs over those siblings and is skipped when their parent is the
            ' selected node.
            If TypeOf tvNodeDrop.Tag Is cTreeQuery Then

                '「検索ワード」Node にドロップされた時、
                '同じ階層にID3タグ検索が存在しない時、Nodeを作成する
                Dim listQuery As New List(Of String)
                Dim lvi As ListViewItem
                For Each lvi In lviItems
                    Dim bIsExist As Boolean = False
                    '自フォルダ以外の時処理する (同フォルダに移動しない...)
                    If tvNodeDrop.Parent IsNot Me.TreeView.SelectedNode Then
                        'NewNodeがすでにあるときはしない (0:検索ない 1:検索あり)
                        Dim tvn2 As TreeNode
                        For Each tvn2 In tvNodeDrop.Parent.Nodes
                            If String.Compare(tvn2.Text, lvi.Text, StringComparison.CurrentCultureIgnoreCase) = 0 Then
                                bIsExist = True
                                Exit For
                            End If
                        Next
                    End If

                    '検索ない時
                    If Not bIsExist Then
                        ' Inserting at position 0 reverses the order. For selected items A and B,
                        ' listQuery becomes B, A.
                        listQuery.Insert(0, lvi.Text)
                    End If
                Next
                '検索ない時
                For Each strQuery As String In listQuery
                    Dim tvQuery As New cTreeQuery(strQuery)
                    'Nodeの追加
                    Dim NewTvNode As TreeNode = tvNodeDrop.Parent.Nodes.Insert(tvNodeDrop.Index, tvQuery.QueryText)
                    NewTvNode.Tag = tvQuery
                    NewTvNode.ImageIndex = TvImg.QUERY_WORD
                    NewTvNode.SelectedImageIndex = TvImg.QUERY_WORD
                    If tvNodeDrop.Parent Is Me.TreeView.SelectedNode Then
                        'Itemを追加
                        AddLvItem(tvNodeDrop.Index, tvQuery, NewTvNode)
                    End If
                Next
            End If
        ElseIf e.Data.GetDataPresent(GetType(TreeNode)) Then
            'TreeNode クラスの時
            'ドラッグされているTreeNodeを取得する
            Dim tvn As TreeNode
            ' Because of the DragOver rule, the dragged node is a sibling of the drop node. A copy
            ' with the same text is inserted just in front of the drop node.
            tvn = CType(e.Data.GetData(GetType(TreeNode)), TreeNode)
            Dim tvNodeAdded As TreeNode = tvNodeDrop.Parent.Nodes.Insert(tvNodeDrop.Index, tvn.Text)

            ' A dragged folder is rebuilt with a fresh cTreeQueryFolder. Each child query is
            ' recreated through the cTreeQuery copy constructor and keeps its image indexes.
            If TypeOf tvn.Tag Is cTreeQueryFolder Then
                Dim _TreeQueryFolder As New cTreeQueryFolder(tvn.Text)
                tvNodeAdded.Tag = _TreeQueryFolder

                Dim tvn2 As TreeNode
                ' Nodeの再移動
                For Each tvn2 In tvn.Nodes
                    Dim NewTvNode2 As TreeNode = tvNodeAdded.Nodes.Add(tvn2.Text)
                    ' Every child of a query folder is cast to cTreeQuery, so a child with any
                    ' other tag would throw here.
                    Dim _TreeQueryOld As cTreeQuery = CType(tvn2.Tag, cTreeQuery)
                    Dim _TreeQuery As New cTreeQuery(_TreeQueryOld)
                    NewTvNode2.Tag = _TreeQuery
                    NewTvNode2.ImageIndex = tvn2.ImageIndex
                    NewTvNode2.SelectedImageIndex = tvn2.SelectedImageIndex
                Next tvn2
            Else
                ' Any dragged node that is not a folder is cast to cTreeQuery and copied the same
                ' way, with its image indexes kept.
                Dim _TreeQueryOld As cTreeQuery = CType(tvn.Tag, cTreeQuery)
                Dim _TreeQuery As New cTreeQuery(_TreeQueryOld)
                tvNodeAdded.Tag = _TreeQuery
                tvNodeAdded.ImageIndex = tvn.ImageIndex
                tvNodeAdded.SelectedImageIndex = tvn.SelectedImageIndex
            End If

            ' Selecting the inserted node moves the user's focus to the new position.
            TreeView.SelectedNode = tvNodeAdded
        End If
        ' Set after any drop, whichever branch ran, to mark that the tree content has changed.
        g_bUpdate = True

        'ハイライト消去
        If Not g_tvNodeHighLight Is Nothing Then
            ' Clears the drop highlight left by DragOver, restoring the colour that node had
            ' before.
            g_tvNodeHighLight.BackColor = g_colorPrevTvNodeHighLight
        End If
        g_tvNodeHighLight = Nothing
    End Sub

    ''' <summary>
    ''' Paints the selected node Silver so the selection stays visible while the tree is unfocused.
    ''' ListView_MouseDoubleClick uses the same Silver marking when it moves the selection.
    ''' </summary>
    Private Sub TreeView_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TreeView.LostFocus
        If Me.TreeView.SelectedNode IsNot Nothing Then
            Me.TreeView.SelectedNode.BackColor = Color.Silver
            Me.TreeView.SelectedNode.ForeColor = Me.TreeView.ForeColor
        End If
    End Sub

    ''' <summary>
    ''' Undoes the Silver marking from LostFocus by using the tree's own colours again.
    ''' </summary>
    Private Sub TreeView_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TreeView.GotFocus
        If Me.TreeView.SelectedNode IsNot Nothing Then
            Me.TreeView.SelectedNode.BackColor = Me.TreeView.BackColor
            Me.TreeView.SelectedNode.ForeColor = Me.TreeView.ForeColor
        End If
    End Sub

    '-------------------------------------------------------------------------------
    ' TreeView_MouseDown()
    ' 関数名    : TreeView_MouseDown
    ' 機能説明  : マウスのボタンが押されたときに発生するイベントハンドラ
    ' 返り値    : なし
    ' 機能      : 右クリックのみ処理を行う
    '-------------------------------------------------------------------------------
    ''' <summary>
    ''' マウスのボタンが押されたときに発生するイベントハンドラ
    ''' </summary>
    ''' <param name="sender">イベントソース</param>
    ''' <param name="e">イベントデータを格納したオブジェクト</param>
    Private Sub TreeView_MouseDown(ByVal sender As System.Object, _
        ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeView.MouseDown

        'マウスダウン時点のノードを求める
        g_tvNodeFocus = TreeView.GetNodeAt(e.X, e.Y)

        ' The right-press flag is set even when no node is under the cursor. MouseUp looks the
        ' node up again at the release point.
        If e.Button = System.Windows.Forms.MouseButtons.Right Then
            '右ボタンを押された場合
            g_bIsMouseDownRight = True

            '右クリックを押されたがアイテムを置いていない部分の時処理を終了
            If g_tvNodeFocus Is Nothing Then
                Exit Sub
            End If

            'ノード内タグ情報でディスパッチ
            If TypeOf g_tvNodeFocus.Tag Is cTreeDrive Then

                'Driveの時

            ElseIf TypeOf g_tvNodeFocus.Tag Is cTreeQueryRoot Then
                ' Only the root-query node with this exact text continues to the Aqua marking.
                ' Other cTreeQueryRoot nodes return without it.
                If g_tvNodeFocus.Text = "お気に入りの検索" Then
                    '検索

                Else
                    '処理終了
                    Exit Sub
                End If

            ElseIf TypeOf g_tvNodeFocus.Tag Is cTreeQueryFolder Then
                '検索パス
            ElseIf TypeOf g_tvNodeFocus.Tag Is cTreeQuery Then
                '検索ワード

            Else
                '処理終了
                Exit Sub
            End If

            '選択されていた背景色を逆転
            g_tvNodeFocus.BackColor = Color.Aqua
            g_tvNodeFocus.ForeColor = Me.TreeView.ForeColor

        Else
            ' Any other button clears the flag, so releasing it never opens a context menu.
            g_bIsMouseDownRight = False

        End If

    End Sub


    '-------------------------------------------------------------------------------
    ' TreeView_MouseUp()
    ' 関数名    : TreeView_MouseUp
    ' 機能説明  : マウスのボタンが離されたときに発生するイベントハンドラ
    ' 返り値    : なし
    ' 機能      : 右クリック時コンテキストメニュー起動
    '-------------------------------------------------------------------------------
    ''' <summary>
    ''' マウスのボタンが離されたときに発生するイベントハンドラ
    ''' </summary>
    ''' <param name="sender">イベントソース</param>
    ''' <param name="e">イベントデータを格納したオブジェクト</param>
    Private Sub TreeView_MouseUp(ByVal sender As System.Object, _
        ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeView.MouseUp

        '右クリックのコンテキストメニューを表示
        If g_bIsMouseDownRight = False Then
            ' Only a release that follows a right press recorded by TreeView_MouseDown opens a
            ' menu.
            Exit Sub
        End If

        'マウスアップ時点のノード取得
        g_tvNodeFocus = TreeView.GetNodeAt(e.X, e.Y)
        ' The node is taken at the release point, which may differ from the pressed node.
        ' Releasing over empty space shows nothing and leaves the flag set.
        If g_tvNodeFocus Is Nothing Then
            Exit Sub
        End If

        'ノード内タグ情報でディスパッチ
        If TypeOf g_tvNodeFocus.Tag Is cTreeDrive Then
            'ドライブ名
            Me.TvContextMenuStripComputer.Show(Me.TreeView, New Point(e.X, e.Y))

        ElseIf TypeOf g_tvNodeFocus.Tag Is cTreeQueryRoot Then
            ' Only the main query root, identified by reference, gets a menu. Other cTreeQueryRoot
            ' nodes, such as the temporary one, get none.
            If g_tvNodeFocus Is g_tvNodeQueryRoot Then
                '検索
                Me.TvContextMenuStripQueryRoot.Show(Me.TreeView, New Point(e.X, e.Y))

            End If
        ElseIf TypeOf g_tvNodeFocus.Tag Is cTreeQueryFolder Then
            '検索パス
            Me.TvContextMenuStripQueryFolder.Show(Me.TreeView, New Point(e.X, e.Y))
        ElseIf TypeOf g_tvNodeFocus.Tag Is cTreeQuery Then
            '検索ワード
            If g_tvNodeFocus.Parent Is g_tvNodeQueryRootTemp Then
                ' Add to Favorites is enabled only for queries directly under the temporary query
                ' root, and is disabled for every other query.
                Me.ToolStripMenuAddToFavorites.Enabled = True
            Else
                Me.ToolStripMenuAddToFavorites.Enabled = False
            End If
            Me.TvContextMenuStripQuery.Show(Me.TreeView, New Point(e.X, e.Y))
        ElseIf TypeOf g_tvNodeFocus.Tag Is cTreeExtProgRoot Then
            '外部プログラム Root
            Me.TvContextMenuStripExtProg.Show(Me.TreeView, New Point(e.X, e.Y))
        End If

        'フラグをクリアーする
        g_bIsMouseDownRight = False
    End Sub

#End Region

#Region "ListView ドラッグ＆ドロップイベント処理"
    ''' <summary>
    ''' Copies the first selected item's text into the query box. In the folders-and-files view it
    ''' also sums the selected items' sizes.
    ''' </summary>
    Private Sub ListView_ItemSelectionChanged(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ListViewItemSelectionChangedEventArgs) Handles ListView.ItemSelectionChanged
        Dim _SelectedItem As ListViewItem

        If Me.ListView.SelectedItems.Count > 0 Then
            Me.cbQueryWord.Text = Me.ListView.SelectedItems(0).Text
            Dim _TotalSize As Long = 0
            If g_ListViewType = ListViewType.FoldersAndFiles Then
                For Each _SelectedItem In Me.ListView.SelectedItems
                    ' Column 1 holds the size as text that CLng must convert. For items of 1024
                    ' and 2048 the total is 3072 before ExchangeUnit formats it.
                    _TotalSize += CLng(_SelectedItem.SubItems(1).Text)
                Next
            End If
            ' In other views the total stays 0, so the label shows ExchangeUnit(0). When nothing
            ' is selected the label keeps its last value.
            Me.ToolStripStatusLabel2.Text = Utility.ExchangeUnit(_TotalSize)
        Else
            Me.cbQueryWord.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Sorting is offered only in the folders-and-files and query-items views. Each view has its
    ''' own cListViewStatus, which remembers the sort column and direction between clicks.
    ''' </summary>
    Private Sub ListView_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles ListView.ColumnClick
        Dim _ListViewStatus As cListViewStatus
        If g_ListViewType = ListViewType.Drives Then
            '未対応
            Return
        ElseIf g_ListViewType = ListViewType.Queries Then
            '未対応
            Return
        ElseIf g_ListViewType = ListViewType.QueryFolder Then
            '未対応
            Return
        ElseIf g_ListViewType = ListViewType.Programs Then

            Return
        End If

        'ListViewItemComparer クラスのインスタンスを作成、
        'ListViewItemSorter プロパティが参照できるよう ListViewItemComparer クラスオブジェクトを格納しておく
        Dim _ListViewItemComparer As ListViewItemComparer = New ListViewItemComparer(e.Column)

        Select Case g_ListViewType
            Case ListViewType.FoldersAndFiles
                ' _ListViewStatus is assigned only for the two views that pass the checks above;
                ' every other view has already returned.
                _ListViewStatus = g_ListViewStatusFoldersAndFiles
            Case ListViewType.QueryItems
                _ListViewStatus = g_ListViewStatusQueryItems
        End Select

        ' Clicking a new column clears the old column's icon and starts ascending. Clicking the
        ' same column toggles the direction, so column 2 clicked three times goes ascending,
        ' descending, ascending.
        If _ListViewStatus.SortColumnIndex <> e.Column Then
            '古いカラム情報を破棄し、新しいカラムのソート状態を「上昇」とする
            Me.ListView.Columns(_ListViewStatus.SortColumnIndex).ImageKey = LvImg.SORT_NONE
            _ListViewStatus.SortDirection = ListViewSortConst.LV_COMPARER_ASC
            _ListViewStatus.SortColumnIndex = e.Column
            Me.ListView.Columns(e.Column).ImageKey = LvImg.SORT_ASC

        Else
            If _ListViewStatus.SortDirection = ListViewSortConst.LV_COMPARER_ASC Then
                'ソート状態が上昇である場合は、降下に変更する
                _ListViewStatus.SortDirection = ListViewSortConst.LV_COMPARER_DESC
                Me.ListView.Columns(e.Column).ImageKey = LvImg.SORT_DESC
            Else
                'ソート状態が降下である場合は、上昇に変更する
                _ListViewStatus.SortDirection = ListViewSortConst.LV_COMPARER_ASC
                Me.ListView.Columns(e.Column).ImageKey = LvImg.SORT_ASC
            End If
        End If

        '列番号を渡して、ItemSorterプロパティを設定する
        _ListViewItemComparer.Direction = _ListViewStatus.SortDirection
        ' The comparer takes the column's data type from the per-column type list, so the column's
        ' values are compared as that type.
        _ListViewItemComparer.Type = _ListViewStatus.m_listColumnType(_ListViewStatus.SortColumnIndex)
        ' Assigning the sorter sorts the list at once. Resetting it to Nothing keeps that order
        ' while stopping automatic re-sorting as items are added later.
        Me.ListView.ListViewItemSorter = _ListViewItemComparer

        Me.ListView.ListViewItemSorter = Nothing
    End Sub

    ''' <summary>
    ''' Records a press on the list as TreeView_MouseDown does; ListView_MouseUp opens the context
    ''' menus after a right press on a row, as their items act on the selected row.
    ''' </summary>
    Private Sub ListView_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListView.MouseDown
        If e.Button = System.Windows.Forms.MouseButtons.Right Then
            g_bIsMouseDownRight = Me.ListView.GetItemAt(e.X, e.Y) IsNot Nothing
        Else
            ' Any non-right press clears the right flag, so the following MouseUp shows no menu.
            g_bIsMouseDownRight = False
            If e.Button = System.Windows.Forms.MouseButtons.Left Then
                g_bIsMouseDownLeft = True
                g_mouseDownPoint = New Point(e.X, e.Y)
            End If
        End If
    End Sub

    ''' <summary>
    ''' リストビューのマウスアップイベント
    ''' </summary>
    ''' <param name="sender">イベントソース</param>
    ''' <param name="e">イベントデータを格納したオブジェクト</param>
    ''' <remarks>右クリックのコンテキストメニュー表示</remarks>
    Private Sub ListView_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListView.MouseUp
        '右クリックのコンテキストメニューを表示
        If g_bIsMouseDownRight = False Then
            Exit Sub
        End If

        ' Drives, folders-and-files and query-items share one menu, and programs have their own.
        ' Other views get no menu, but the flags are still cleared below.
        If g_ListViewType = ListViewType.Drives OrElse _
            g_ListViewType = ListViewType.FoldersAndFiles OrElse _
                g_ListViewType = ListViewType.QueryItems Then
            Me.LvContextMenuStrip.Show(Me.ListView, New Point(e.X, e.Y))
        ElseIf g_ListViewType = ListViewType.Programs Then
            Me.LvContextMenuStripExtProg.Show(Me.ListView, New Point(e.X, e.Y))
        End If

        'フラグをクリアする
        g_bIsMouseDownRight = False
        g_bIsMouseDownLeft = False
        ' Resetting the stored point together with both flags leaves no stale press state for the
        ' next click.
        g_mouseDownPoint = Point.Empty
    End Sub

    ''' <summary>
    ''' Acts on the item under the cursor, and does nothing when the double-click hits empty space.
    ''' </summary>
    Private Sub ListView_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListView.MouseDoubleClick
        Dim _LvItem As ListViewItem = Me.ListView.GetItemAt(e.X, e.Y)
        If _LvItem Is Nothing Then
            Exit Sub
        End If

        If g_ListViewType = ListViewType.Programs Then
            Call ExecExtProgram(_LvItem)
        ElseIf g_ListViewType = ListViewType.Drives Then
            Dim _cLvItem As cLvItem = CType(_LvItem.Tag, cLvItem)
            Me.TreeView.SelectedNode.BackColor = Me.TreeView.BackColor
            Me.TreeView.SelectedNode.ForeColor = Me.TreeView.ForeColor
            Me.TreeView.SelectedNode = _cLvItem.tvNodeParent
            Me.TreeView.SelectedNode.BackColor = Color.Silver
            Me.TreeView.SelectedNode.ForeColor = Me.TreeView.ForeColor
        Else
            Dim _Path As String
            ' Items without a tag stand for files or folders and are opened through their path.
            If _LvItem.Tag Is Nothing Then
                If g_ListViewType = ListViewType.QueryItems Then
                    If _LvItem.SubItems(2).Text.Length > 0 Then
                        ' The path is column 2, then column 3, a backslash and the item name. Rows
                        ' with an empty column 2 get no path.
                        _Path = _LvItem.SubItems(2).Text & _LvItem.SubItems(3).Text & "\" & _LvItem.SubItems(0).Text
                    End If
                End If
                If g_ListViewType = ListViewType.FoldersAndFiles Then
                    '関連付けされたアプリケーションで非同期実行
                    Dim _TreeDrive As cTreeDrive = GetDriveInfo(Me.TreeView.SelectedNode)
                    Dim _tvNode As TreeNode = Me.TreeView.SelectedNode
                    ' In folders-and-files, the path is built only when GetDriveInfo reports the
                    ' drive as mounted. The base is the drive letter for a drive node, otherwise
                    ' the folder's full name.
                    If _TreeDrive.Mount Then
                        If TypeOf _tvNode.Tag Is cTreeDrive Then
                            _Path = _TreeDrive.DriveLetter
                        Else
                            Dim _TreeFolder As cTreeFolder = CType(_tvNode.Tag, cTreeFolder)
                            _Path = _TreeFolder.FolderFullName
                        End If
                        ' A separator is added only when it is missing, so "C:\Data" becomes
                        ' "C:\Data\" before the name is appended, while a base that already ends
                        ' in "\" is used unchanged.
                        If _Path.Substring(_Path.Length - 1, 1) <> "\" Then
                            _Path += "\"
                        End If
                        _Path += _LvItem.SubItems(0).Text
                    End If
                End If
                Try
                    ' Process.Start opens the path with its associated application. Any failure is
                    ' reported with the path that was tried.
                    Process.Start(_Path)
                Catch ex As Exception
                    MsgBox("起動に失敗しました。" & vbNewLine & _Path)
                End Try
            Else
                ' Tagged items represent tree nodes, so double-clicking one navigates the tree
                ' there, with the same recolouring as in the drives view.
                Dim _cLvItem As cLvItem = CType(_LvItem.Tag, cLvItem)
                Me.TreeView.SelectedNode.BackColor = Me.TreeView.BackColor
                Me.TreeView.SelectedNode.ForeColor = Me.TreeView.ForeColor
                Me.TreeView.SelectedNode = _cLvItem.tvNodeParent
                Me.TreeView.SelectedNode.BackColor = Color.Silver
                Me.TreeView.SelectedNode.ForeColor = Me.TreeView.ForeColor
            End If
        End If
    End Sub

    ''' <summary>
    ''' What a drag carries depends on the current view. File views offer real paths for other
    ''' applications, while query and program views drag the selected item collection.
    ''' </summary>
    Private Sub ListView_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles ListView.ItemDrag
        Select Case g_ListViewType
            Case ListViewType.FoldersAndFiles
                Dim _TreeDrive As cTreeDrive = GetDriveInfo(Me.TreeView.SelectedNode)
                Dim _tvNode As TreeNode = Me.TreeView.SelectedNode

                ' Paths are built only for a mounted drive, using the same base-path rule as
                ' ListView_MouseDoubleClick.
                If _TreeDrive.Mount Then
                    Dim _Path As String
                    If TypeOf _tvNode.Tag Is cTreeDrive Then
                        _Path = _TreeDrive.DriveLetter
                    Else
                        Dim _TreeFolder As cTreeFolder = CType(_tvNode.Tag, cTreeFolder)
                        _Path = _TreeFolder.FolderFullName
                    End If
                    If _Path.Substring(_Path.Length - 1, 1) <> "\" Then
                        _Path += "\"
                    End If
                    Dim _NumFiles As Integer = 0
                    Dim _isFileExists As Boolean = False
                    Dim _strAbsPath As String
                    Dim strPaths() As String
                    For Each _LvItem As ListViewItem In Me.ListView.SelectedItems
                        _strAbsPath = _Path & _LvItem.SubItems(0).Text
                        _isFileExists = False
                        ' Items showing the CLOSEFOLDER image are checked as directories and all
                        ' others as files. Entries missing from disk are left out of the drag.
                        If _LvItem.ImageKey = LvImg.CLOSEFOLDER Then
                            If Directory.Exists(_strAbsPath) Then
                                _isFileExists = True
                            End If
                        Else
                            If File.Exists(_strAbsPath) Then
                                _isFileExists = True
                            End If
                        End If
                        If _isFileExists Then
                            ' The array grows by one for each existing path, so three existing
                            ' items give strPaths(0) to strPaths(2).
                            ReDim Preserve strPaths(_NumFiles)
                            strPaths(_NumFiles) = _strAbsPath
                            _NumFiles += 1
                        End If
                    Next

                    ' When no selected item exists on disk, no drag starts. Otherwise the paths
                    ' are offered as a FileDrop that allows only Link.
                    If _NumFiles > 0 Then
                        Dim _DataObj As DataObject = New DataObject(DataFormats.FileDrop, strPaths)

                        Me.ListView.DoDragDrop(_DataObj, DragDropEffects.Link)
                    End If
                End If
            Case ListViewType.Queries
                'DoDragDropを行う
                'マウスのボタンが押されていればドラッグを開始
                'ドラッグ開始
                'ListViewにドロップされた時、
                'ドロップ時のADEを取得（move or copy)
                'move なら元データを削除する
                Dim _SelectedItems As ListView.SelectedListViewItemCollection = Me.ListView.SelectedItems
                ' The first selected item decides the allowed effects. Queries owned by the
                ' temporary query root may only be copied, and all others allow every effect.
                Dim _cLvItem As cLvItem = CType(_SelectedItems(0).Tag, cLvItem)
                Dim dde As DragDropEffects
                If _cLvItem.tvNodeParent Is g_tvNodeQueryRootTemp Then
                    dde = Me.ListView.DoDragDrop(_SelectedItems, DragDropEffects.Copy)
                Else
                    dde = Me.ListView.DoDragDrop(_SelectedItems, DragDropEffects.All)
                End If

                ' DoDragDrop returns the effect the drop target chose. When the Move bit is set,
                ' the source removes the tree node and list row of each dragged item.
                If (dde And DragDropEffects.Move) = DragDropEffects.Move Then
                    Dim _Lvi As ListViewItem
                    For Each _Lvi In _SelectedItems
                        _cLvItem = CType(_Lvi.Tag, cLvItem)
                        _cLvItem.tvNodeParent.Remove()
                        _Lvi.Remove()
                    Next
                End If

            Case ListViewType.QueryItems
                Dim _NumFiles As Integer = 0
                Dim strPaths() As String
                For Each _LvItem As ListViewItem In Me.ListView.SelectedItems
                    ' Paths are built as in ListView_MouseDoubleClick. Rows with an empty column
                    ' 2, or whose file does not exist, are skipped.
                    If _LvItem.SubItems(2).Text.Length > 0 Then
                        Dim _Path As String = _LvItem.SubItems(2).Text & _LvItem.SubItems(3).Text & "\" & _LvItem.SubItems(0).Text
                        If File.Exists(_Path) Then
                            ReDim Preserve strPaths(_NumFiles)
                            strPaths(_NumFiles) = _Path
                            _NumFiles += 1
                        End If
                    End If
                Next

                If _NumFiles > 0 Then
                    Dim _DataObj As DataObject = New DataObject(DataFormats.FileDrop, strPaths)
                    Me.ListView.DoDragDrop(_DataObj, DragDropEffects.Link)
                End If

            ' Dragging programs allows only Move. The reorder itself is done by ListView_DragOver
            ' and ListView_DragDrop on this same list.
            Case ListViewType.Programs

                '外部プログラムを並べ替える　External Program
                Dim _SelectedItems As ListView.SelectedListViewItemCollection = Me.ListView.SelectedItems

                Me.ListView.DoDragDrop(_SelectedItems, DragDropEffects.Move)

        End Select

    End Sub

    ''' <summary>
    ''' A drop is accepted only in the programs view, only for a dragged item collection, and only
    ''' over a row that is not itself being dragged.
    ''' </summary>
    Private Sub ListView_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles ListView.DragOver
        'とりあえずマウスカーソルはドロップを示す
        e.Effect = DragDropEffects.Move

        Dim _LvItemTarget As ListViewItem
        Dim _LvItemDrop As ListViewItem = Nothing
        If g_ListViewType = ListViewType.Programs Then
            '外部プログラム順番入れ替えの場合
            If e.Data.GetDataPresent(GetType(ListView.SelectedListViewItemCollection)) Then
                If e.Effect <> DragDropEffects.None Then
                    'ドロップされたデータを取得する
                    _LvItemDrop = Me.ListView.GetItemAt(Me.ListView.PointToClient(New Point(e.X, e.Y)).X, _
                                                        Me.ListView.PointToClient(New Point(e.X, e.Y)).Y)

                    If Not _LvItemDrop Is Nothing Then
                        '外部プログラムの順番入れ替え
                        '自項目以外の場合のみ
                        For Each _LvItemTarget In Me.ListView.SelectedItems
                            ' Hovering over any dragged row refuses the drop, since moving items
                            ' in front of themselves would change nothing.
                            If _LvItemTarget Is _LvItemDrop Then
                                e.Effect = DragDropEffects.None
                                Exit For
                            End If
                        Next
                        If e.Effect <> DragDropEffects.None Then
                            'ハイライトを表示する
                            If Not g_lvItemHighLight Is Nothing Then
                                ' The previous highlight is restored before the new row's colour
                                ' is saved, so the saved colour is never Aqua.
                                g_lvItemHighLight.SubItems(0).BackColor = g_colorPrevLvItemHighLight
                            End If
                            g_colorPrevLvItemHighLight = _LvItemDrop.SubItems(0).BackColor
                            _LvItemDrop.SubItems(0).BackColor = Color.Aqua
                            g_lvItemHighLight = _LvItemDrop
                        End If
                    Else
                        e.Effect = DragDropEffects.None
                    End If
                Else
                    e.Effect = DragDropEffects.None
                End If
            Else
                e.Effect = DragDropEffects.None
            End If
        Else
            '外部プログラム以外
            e.Effect = DragDropEffects.None
        End If

        ' Every refusing path ends here, so no row stays Aqua once the cursor leaves a valid
        ' target.
        If e.Effect = DragDropEffects.None Then
            'ハイライト消去
            If Not g_lvItemHighLight Is Nothing Then
                g_lvItemHighLight.SubItems(0).BackColor = g_colorPrevLvItemHighLight
            End If
            g_lvItemHighLight = Nothing
        End If

    End Sub

    ''' <summary>
    ''' ListView_DragOver only admits drops over an unselected row, so _LvItemDrop refers to a real
    ''' row here.
    ''' </summary>
    Private Sub ListView_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles ListView.DragDrop
        'ドロップされたデータを取得する
        Dim _LvItemDrop As ListViewItem = Me.ListView.GetItemAt(Me.ListView.PointToClient(New Point(e.X, e.Y)).X, _
                                                        Me.ListView.PointToClient(New Point(e.X, e.Y)).Y)

        If e.Data.GetDataPresent(GetType(ListView.SelectedListViewItemCollection)) Then
            'ListView クラスの時
            Dim _SelectedItems As ListView.SelectedListViewItemCollection
            _SelectedItems = CType(e.Data.GetData(GetType(ListView.SelectedListViewItemCollection)), ListView.SelectedListViewItemCollection)

            '外部プログラム順番入れ替え時処理
            'Listviewの順番入れ替え
            Dim _LvItemTarget As ListViewItem
            Dim _CloneItem As ListViewItem
            For Each _LvItemTarget In _SelectedItems
                _CloneItem = CType(_LvItemTarget.Clone, ListViewItem)
                ' Mono's Clone copies the selection too; the copy must not go with the originals below.
                _CloneItem.Selected = False
                ' Each copy goes in at the drop row's current index, which pushes that row down.
                ' With A and B dragged onto row D at index 3, A goes to 3 and B to 4, keeping the
                ' order A, B, D.
                Me.ListView.Items.Insert(_LvItemDrop.Index, _CloneItem)

            Next
            ' The originals are removed only after all copies are placed, so the first loop runs
            ' over an unchanged selection.
            For Each _LvItemTarget In _SelectedItems
                _LvItemTarget.Remove()
            Next

            'ListView上のプログラムをExternalPrgコレクションにコピー
            Dim _cTreeExtProgRoot As cTreeExtProgRoot = CType(g_tvNodeExtProgRoot.Tag, cTreeExtProgRoot)
            ' The program root's list is rebuilt in on-screen order, so its order matches the list
            ' after the move. Each row's tag is cast to cTreeExtProgram.
            _cTreeExtProgRoot.m_listPrograms.Clear()
            Dim _cTreeExtProgram As cTreeExtProgram
            For Each _LvItem As ListViewItem In Me.ListView.Items
                _cTreeExtProgram = CType(_LvItem.Tag, cTreeExtProgram)
                _cTreeExtProgRoot.m_listPrograms.Add(_cTreeExtProgram)
            Next
            ' Marks the reordered program list as a change.
            Me.g_bUpdate = True
        End If

        'ハイライト消去
        If Not g_lvItemHighLight Is Nothing Then
            ' Clears the drop highlight that ListView_DragOver painted, restoring its saved
            ' colour.
            g_lvItemHighLight.SubItems(0).BackColor = g_colorPrevLvItemHighLight
        End If
        g_lvItemHighLight = Nothing
    End Sub

#End Region

End Class
