<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Manager
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.MenuStrip = New System.Windows.Forms.MenuStrip()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AddDriveToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemSaveTSV = New System.Windows.Forms.ToolStripMenuItem()
        Me.EditToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SelectAllToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemOptions = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ContentsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.cbQueryWord = New System.Windows.Forms.ComboBox()
        Me.btnQuery = New System.Windows.Forms.Button()
        Me.cbIncludeBrokenDrive = New System.Windows.Forms.CheckBox()
        Me.btnSizeCompare = New System.Windows.Forms.Button()
        Me.cbxPlugins = New System.Windows.Forms.ComboBox()
        Me.btnRunPlugin = New System.Windows.Forms.Button()
        Me.SplitContainer = New System.Windows.Forms.SplitContainer()
        Me.TreeView = New System.Windows.Forms.TreeView()
        Me.TreeNodeImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.ListView = New System.Windows.Forms.ListView()
        Me.ListNodeImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.StatusStrip = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel2 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.TvContextMenuStripComputer = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.TvToolStripMenuItemReQuery = New System.Windows.Forms.ToolStripMenuItem()
        Me.TvToolStripMenuMarkBroken = New System.Windows.Forms.ToolStripMenuItem()
        Me.TvToolStripMenuExcludeQuery = New System.Windows.Forms.ToolStripMenuItem()
        Me.TvToolStripMenuItemDel = New System.Windows.Forms.ToolStripMenuItem()
        Me.LvContextMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.LvToolStripMenuItemStartExplorer = New System.Windows.Forms.ToolStripMenuItem()
        Me.LvToolStripMenuItemNameCopy = New System.Windows.Forms.ToolStripMenuItem()
        Me.TvContextMenuStripQuery = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuAddToFavorites = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuUpdateQuery = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuDeleteQuery = New System.Windows.Forms.ToolStripMenuItem()
        Me.TvContextMenuStripQueryRoot = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuMakeNewFolder = New System.Windows.Forms.ToolStripMenuItem()
        Me.TvContextMenuStripQueryFolder = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuQueryFolderQueryAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuDeleteQueryFolder = New System.Windows.Forms.ToolStripMenuItem()
        Me.TvContextMenuStripExtProg = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuExtProgAdd = New System.Windows.Forms.ToolStripMenuItem()
        Me.LvContextMenuStripExtProg = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuExtProgExec = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuExtProgEdit = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuExtProgDel = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.MenuStrip.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SplitContainer.Panel1.SuspendLayout()
        Me.SplitContainer.Panel2.SuspendLayout()
        Me.SplitContainer.SuspendLayout()
        Me.StatusStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip
        '
        Me.MenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.EditToolStripMenuItem, Me.ToolsToolStripMenuItem, Me.HelpToolStripMenuItem})
        Me.MenuStrip.Name = "MenuStrip"
        Me.MenuStrip.TabIndex = 0
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AddDriveToolStripMenuItem, Me.ToolStripMenuItemSaveTSV})
        Me.FileToolStripMenuItem.Text = "ファイル(&F)"
        Me.AddDriveToolStripMenuItem.Text = "ドライブの追加(&A)"
        Me.ToolStripMenuItemSaveTSV.Text = "タブ区切りテキストで保存(&S)..."
        Me.EditToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.SelectAllToolStripMenuItem})
        Me.EditToolStripMenuItem.Text = "編集(&E)"
        Me.SelectAllToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.A), System.Windows.Forms.Keys)
        Me.SelectAllToolStripMenuItem.Text = "すべて選択(&A)"
        Me.ToolsToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItemOptions})
        Me.ToolsToolStripMenuItem.Text = "ツール(&T)"
        Me.ToolStripMenuItemOptions.Text = "オプション(&O)..."
        Me.HelpToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ContentsToolStripMenuItem, Me.AboutToolStripMenuItem})
        Me.HelpToolStripMenuItem.Text = "ヘルプ(&H)"
        Me.ContentsToolStripMenuItem.Text = "目次(&C)"
        Me.AboutToolStripMenuItem.Text = "バージョン情報(&A)..."
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.cbQueryWord)
        Me.Panel1.Controls.Add(Me.btnQuery)
        Me.Panel1.Controls.Add(Me.cbIncludeBrokenDrive)
        Me.Panel1.Controls.Add(Me.btnSizeCompare)
        Me.Panel1.Controls.Add(Me.cbxPlugins)
        Me.Panel1.Controls.Add(Me.btnRunPlugin)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(784, 32)
        Me.Panel1.TabIndex = 1
        Me.cbQueryWord.Location = New System.Drawing.Point(8, 6)
        Me.cbQueryWord.Name = "cbQueryWord"
        Me.cbQueryWord.Size = New System.Drawing.Size(220, 20)
        Me.cbQueryWord.TabIndex = 0
        Me.btnQuery.Location = New System.Drawing.Point(234, 5)
        Me.btnQuery.Name = "btnQuery"
        Me.btnQuery.Size = New System.Drawing.Size(60, 22)
        Me.btnQuery.TabIndex = 1
        Me.btnQuery.Text = "検索"
        Me.ToolTip.SetToolTip(Me.btnQuery, "正規表現で検索します")
        Me.cbIncludeBrokenDrive.AutoSize = True
        Me.cbIncludeBrokenDrive.Location = New System.Drawing.Point(302, 8)
        Me.cbIncludeBrokenDrive.Name = "cbIncludeBrokenDrive"
        Me.cbIncludeBrokenDrive.TabIndex = 2
        Me.cbIncludeBrokenDrive.Text = "壊れたドライブも検索"
        Me.btnSizeCompare.Location = New System.Drawing.Point(450, 5)
        Me.btnSizeCompare.Name = "btnSizeCompare"
        Me.btnSizeCompare.Size = New System.Drawing.Size(80, 22)
        Me.btnSizeCompare.TabIndex = 3
        Me.btnSizeCompare.Text = "サイズ比較"
        Me.ToolTip.SetToolTip(Me.btnSizeCompare, "同じサイズのファイルだけを残します")
        Me.cbxPlugins.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbxPlugins.Location = New System.Drawing.Point(540, 6)
        Me.cbxPlugins.Name = "cbxPlugins"
        Me.cbxPlugins.Size = New System.Drawing.Size(160, 20)
        Me.cbxPlugins.TabIndex = 4
        Me.btnRunPlugin.Location = New System.Drawing.Point(706, 5)
        Me.btnRunPlugin.Name = "btnRunPlugin"
        Me.btnRunPlugin.Size = New System.Drawing.Size(60, 22)
        Me.btnRunPlugin.TabIndex = 5
        Me.btnRunPlugin.Text = "実行"
        Me.ToolTip.SetToolTip(Me.btnRunPlugin, "選んだプラグインを実行します")
        '
        'SplitContainer
        '
        Me.SplitContainer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer.Name = "SplitContainer"
        Me.SplitContainer.Panel1.Controls.Add(Me.TreeView)
        Me.SplitContainer.Panel2.Controls.Add(Me.ListView)
        Me.SplitContainer.Size = New System.Drawing.Size(784, 480)
        Me.SplitContainer.SplitterDistance = 240
        Me.SplitContainer.TabIndex = 2
        '
        'TreeView
        '
        Me.TreeView.AllowDrop = True
        Me.TreeView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeView.HideSelection = False
        Me.TreeView.ImageIndex = 0
        Me.TreeView.ImageList = Me.TreeNodeImageList
        Me.TreeView.LabelEdit = True
        Me.TreeView.Name = "TreeView"
        Me.TreeView.SelectedImageIndex = 1
        Me.TreeView.TabIndex = 0
        '
        'TreeNodeImageList: blank placeholders, one at each TvImg index
        '
        Me.TreeNodeImageList.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.TreeNodeImageList.ImageSize = New System.Drawing.Size(16, 16)
        For nImage As Integer = 0 To TvImg.EXT_PROGRAM
            Me.TreeNodeImageList.Images.Add(New System.Drawing.Bitmap(16, 16))
        Next
        '
        'ListView
        '
        Me.ListView.AllowDrop = True
        Me.ListView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListView.FullRowSelect = True
        Me.ListView.HideSelection = False
        Me.ListView.Name = "ListView"
        Me.ListView.ShowItemToolTips = True
        Me.ListView.SmallImageList = Me.ListNodeImageList
        Me.ListView.TabIndex = 0
        Me.ListView.View = System.Windows.Forms.View.Details
        '
        'ListNodeImageList: blank placeholders, one under each LvImg key
        '
        Me.ListNodeImageList.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ListNodeImageList.ImageSize = New System.Drawing.Size(16, 16)
        For Each strKey As String In New String() {LvImg.CLOSEFOLDER, LvImg.OPENFOLDER, LvImg.ETC, LvImg.HDD, LvImg.FD, LvImg.CD, _
                                                   LvImg.HDD_BROKEN, LvImg.EXCLUDE_QUERY, LvImg.QUERY_WORD, LvImg.SORT_ASC, _
                                                   LvImg.SORT_DESC, LvImg.SORT_NONE, LvImg.PROG_WIN, LvImg.PROG_DOS}
            Me.ListNodeImageList.Images.Add(strKey, New System.Drawing.Bitmap(16, 16))
        Next
        '
        'StatusStrip
        '
        Me.StatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1, Me.ToolStripStatusLabel2})
        Me.StatusStrip.Name = "StatusStrip"
        Me.StatusStrip.TabIndex = 3
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Spring = True
        Me.ToolStripStatusLabel1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ToolStripStatusLabel2.Name = "ToolStripStatusLabel2"
        '
        'TvContextMenuStripComputer
        '
        Me.TvContextMenuStripComputer.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TvToolStripMenuItemReQuery, Me.TvToolStripMenuMarkBroken, Me.TvToolStripMenuExcludeQuery, Me.TvToolStripMenuItemDel})
        Me.TvContextMenuStripComputer.Name = "TvContextMenuStripComputer"
        Me.TvToolStripMenuItemReQuery.Text = "再スキャン"
        Me.TvToolStripMenuMarkBroken.Text = "壊れたドライブ (切替)"
        Me.TvToolStripMenuExcludeQuery.Text = "検索から除外 (切替)"
        Me.TvToolStripMenuItemDel.Text = "削除"
        '
        'LvContextMenuStrip
        '
        Me.LvContextMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.LvToolStripMenuItemStartExplorer, Me.LvToolStripMenuItemNameCopy})
        Me.LvContextMenuStrip.Name = "LvContextMenuStrip"
        Me.LvToolStripMenuItemStartExplorer.Text = "エクスプローラで開く"
        Me.LvToolStripMenuItemNameCopy.Text = "名前をコピー"
        '
        'TvContextMenuStripQuery
        '
        Me.TvContextMenuStripQuery.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuAddToFavorites, Me.ToolStripMenuUpdateQuery, Me.ToolStripMenuDeleteQuery})
        Me.TvContextMenuStripQuery.Name = "TvContextMenuStripQuery"
        Me.ToolStripMenuAddToFavorites.DropDownItems.Add("-")
        Me.ToolStripMenuAddToFavorites.Text = "お気に入りに追加"
        Me.ToolStripMenuUpdateQuery.Text = "再検索"
        Me.ToolStripMenuDeleteQuery.Text = "削除"
        '
        'TvContextMenuStripQueryRoot
        '
        Me.TvContextMenuStripQueryRoot.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuMakeNewFolder})
        Me.TvContextMenuStripQueryRoot.Name = "TvContextMenuStripQueryRoot"
        Me.ToolStripMenuMakeNewFolder.Text = "新しいフォルダ"
        '
        'TvContextMenuStripQueryFolder
        '
        Me.TvContextMenuStripQueryFolder.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuQueryFolderQueryAll, Me.ToolStripMenuDeleteQueryFolder})
        Me.TvContextMenuStripQueryFolder.Name = "TvContextMenuStripQueryFolder"
        Me.ToolStripMenuQueryFolderQueryAll.Text = "すべて再検索"
        Me.ToolStripMenuDeleteQueryFolder.Text = "削除"
        '
        'TvContextMenuStripExtProg
        '
        Me.TvContextMenuStripExtProg.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuExtProgAdd})
        Me.TvContextMenuStripExtProg.Name = "TvContextMenuStripExtProg"
        Me.ToolStripMenuExtProgAdd.Text = "外部プログラムの追加..."
        '
        'LvContextMenuStripExtProg
        '
        Me.LvContextMenuStripExtProg.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuExtProgExec, Me.ToolStripMenuExtProgEdit, Me.ToolStripMenuExtProgDel})
        Me.LvContextMenuStripExtProg.Name = "LvContextMenuStripExtProg"
        Me.ToolStripMenuExtProgExec.Text = "実行"
        Me.ToolStripMenuExtProgEdit.Text = "編集..."
        Me.ToolStripMenuExtProgDel.Text = "削除"
        '
        'Manager
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(784, 561)
        Me.Controls.Add(Me.SplitContainer)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.StatusStrip)
        Me.Controls.Add(Me.MenuStrip)
        Me.MainMenuStrip = Me.MenuStrip
        Me.Name = "Manager"
        Me.Text = "rdmgr"
        Me.MenuStrip.ResumeLayout(False)
        Me.MenuStrip.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.SplitContainer.Panel1.ResumeLayout(False)
        Me.SplitContainer.Panel2.ResumeLayout(False)
        Me.SplitContainer.ResumeLayout(False)
        Me.StatusStrip.ResumeLayout(False)
        Me.StatusStrip.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents AboutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents TreeNodeImageList As System.Windows.Forms.ImageList
    Friend WithEvents MenuStrip As System.Windows.Forms.MenuStrip
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents EditToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SelectAllToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemOptions As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ContentsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnSizeCompare As System.Windows.Forms.Button
End Class
