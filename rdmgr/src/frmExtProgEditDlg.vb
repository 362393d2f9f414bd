' Edits the settings of one external program entry in a modal dialog that must be owned by a
' Manager form. Load fills the combos from the Manager's query tree. When a program object was
' passed in, Load copies its fields into the controls; otherwise it sets defaults for a new entry.
' The query-word and parameter lists are edited directly in their controls. OK only validates and
' closes with an OK result, while Execute builds a separate program object from the current
' controls and runs it, leaving the passed-in object untouched.
Imports System.Windows.Forms

Public Class frmExtProgEditDlg

    ''' <summary>
    ''' Entry being edited, or Nothing for a new one; Load reads it, but no handler in this form
    ''' writes back to it.
    ''' </summary>
    Private m_Program As cTreeExtProgram = Nothing

    Public Sub New(Program As cTreeExtProgram)
        Me.m_Program = Program

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Checks the required fields in order and stops at the first missing one, so the user sees a
    ''' single warning per click and the dialog stays open.
    ''' </summary>
    Private Sub OK_Button_Click(sender As System.Object, e As System.EventArgs) Handles OK_Button.Click
        If txbName.Text.Trim.Length = 0 Then
            MsgBox("名称が設定されていません。", MsgBoxStyle.Critical, "警告")
            Exit Sub
        End If
        If cmbQueryFolder.SelectedIndex = -1 Then
            MsgBox("検索フォルダが設定されていません。", MsgBoxStyle.Critical, "警告")
            Exit Sub
        End If
        ' Index 0 is the placeholder entry inserted by Load, so query words are required only when
        ' that entry is chosen rather than a real query folder.
        If cmbQueryFolder.SelectedIndex = 0 Then
            If lbxQueryWord.Items.Count = 0 Then
                MsgBox("検索ワードが登録されていません。", MsgBoxStyle.Critical, "警告")
                Exit Sub
            End If
        End If
        If txbXmlFile.Text.Trim.Length = 0 Then
            MsgBox("出力先が設定されていません。", MsgBoxStyle.Critical, "警告")
            Exit Sub
        End If
        If cmbProgKind.SelectedIndex = -1 Then
            MsgBox("プログラム種類が設定されていません。", MsgBoxStyle.Critical, "警告")
            Exit Sub
        End If
        If txbProgram.Text.Trim.Length = 0 Then
            MsgBox("プログラムが設定されていません。", MsgBoxStyle.Critical, "警告")
            Exit Sub
        End If

        ' Compares by text rather than index, so any other selection discards the query words that
        ' are only meaningful with the placeholder entry.
        If cmbQueryFolder.Text <> "(検索フォルダの一部)" Then
            lbxQueryWord.Items.Clear()
        End If

        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(sender As System.Object, e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub frmExtProgEditDlg_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ' The cast requires the form to have been shown with a Manager as its owner;
        ' Manager.TvNodeQueryRoot supplies the folder names.
        Dim Manager As Manager = Me.Owner

        For Each nodeChildQueryRoot As System.Windows.Forms.TreeNode In Manager.TvNodeQueryRoot.Nodes
            Me.cmbQueryFolder.Items.Add(nodeChildQueryRoot.Text)
            Me.cmbFilterQueryFolder.Items.Add(nodeChildQueryRoot.Text)
        Next
        ' Inserted after the loop, so cmbQueryFolder's indexes are one higher than
        ' cmbFilterQueryFolder's for the same folder name.
        Me.cmbQueryFolder.Items.Insert(0, "(検索フォルダの一部)")

        ' The order of these entries defines the numeric ProgramKind: SelectedIndex is stored
        ' directly, so 0 is the first entry and 2 the third.
        Me.cmbProgKind.Items.Add("バッチ")
        Me.cmbProgKind.Items.Add("Window")
        Me.cmbProgKind.Items.Add("実行しない")

        Me.cmbParam.Items.Add("(入力)")
        Me.cmbParam.Items.Add("(フォルダ選択)")
        Me.cmbParam.Items.Add("(ファイル選択)")

        With Me.ListViewParam
            .View = System.Windows.Forms.View.Details
            .Columns.Add("No", 40, HorizontalAlignment.Right)
            .Columns.Add("コマンド", 100, HorizontalAlignment.Left)
            .Columns.Add("パラメータ", 100, HorizontalAlignment.Left)
            .Columns.Add("タイプ", 100, HorizontalAlignment.Left)
            .Columns.Add("プロンプト", 150, HorizontalAlignment.Left)
        End With

        ' New entry: SelectedIndex is still -1, so the query-word controls stay disabled until the
        ' placeholder is picked, and the checkbox and radio defaults are set here.
        If m_Program Is Nothing Then
            lbxQueryWord.Enabled = False
            cmbFilterQueryFolder.Enabled = False
            cmbFilterQueryWord.Enabled = False
            btnCopyToQueryWord.Enabled = False
            cbDisplayWindow.Checked = True
            rbString.Checked = True
            cbIncludeExDrive.Checked = False
            cbMountDriveOnly.Checked = True
            Exit Sub
        End If

        txbName.Text = m_Program.Name
        ' When the text matches an item, the combo selects it and
        ' cmbQueryFolder_SelectedIndexChanged sets the enabled state of the query-word controls.
        cmbQueryFolder.Text = m_Program.QueryFolderName
        txbXmlFile.Text = m_Program.OutPutXmlFile
        cmbProgKind.SelectedIndex = m_Program.ProgramKind
        txbProgram.Text = m_Program.Program
        cbDisplayWindow.Checked = m_Program.DisplayWindow
        cbIncludeExDrive.Checked = m_Program.IncludeExDrive
        cbMountDriveOnly.Checked = m_Program.MountDriveOnly

        For Each strQueryWord As String In m_Program.m_listStrQueryWord
            Me.lbxQueryWord.Items.Add(strQueryWord)
        Next

        For Each programParam As cProgramParam In m_Program.m_listParams
            Dim item As System.Windows.Forms.ListViewItem
            With Me.ListViewParam
                ' The first column holds the 1-based row number, e.g. the third parameter shows 3;
                ' btnParamDel renumbers these after a deletion.
                item = .Items.Add(.Items.Count + 1)
                item.SubItems.Add(programParam.Command)
                item.SubItems.Add(programParam.Param)
                item.SubItems.Add(programParam.ParamType)
                item.SubItems.Add(programParam.Prompt)
            End With
        Next

    End Sub

    ''' <summary>
    ''' Keeps the query-word editing controls enabled only while the placeholder entry at index 0 is
    ''' selected.
    ''' </summary>
    Private Sub cmbQueryFolder_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cmbQueryFolder.SelectedIndexChanged
        If cmbQueryFolder.SelectedIndex = 0 Then
            lbxQueryWord.Enabled = True
            cmbFilterQueryFolder.Enabled = True
            cmbFilterQueryWord.Enabled = True
            btnCopyToQueryWord.Enabled = True
        Else
            lbxQueryWord.Enabled = False
            cmbFilterQueryFolder.Enabled = False
            cmbFilterQueryWord.Enabled = False
            btnCopyToQueryWord.Enabled = False
        End If

    End Sub

    Private Sub cmbFilterQueryFolder_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles cmbFilterQueryFolder.SelectedIndexChanged
        Dim Manager As Manager = Me.Owner

        ' Cleared first so the word list only shows the children of the folder just chosen.
        cmbFilterQueryWord.Items.Clear()

        For Each NodeQueryFolder As System.Windows.Forms.TreeNode In Manager.TvNodeQueryRoot.Nodes
            ' Matches folders by display text, so if two folders share a name, the words of both
            ' are listed.
            If cmbFilterQueryFolder.Text = NodeQueryFolder.Text Then
                For Each NodeQueryWord As System.Windows.Forms.TreeNode In NodeQueryFolder.Nodes
                    Me.cmbFilterQueryWord.Items.Add(NodeQueryWord.Text)
                Next
            End If
        Next
    End Sub

    Private Sub btnCopyToQueryWord_Click(sender As System.Object, e As System.EventArgs) Handles btnCopyToQueryWord.Click
        If cmbFilterQueryWord.Text.Trim.Length = 0 Then
            MsgBox("検索ワードを選択または入力してください。", MsgBoxStyle.Critical, "警告")
            Exit Sub
        End If

        ' Rejects an exact duplicate of a word already in the list; the text may be picked from
        ' the combo or typed freely.
        For i As Integer = 0 To Me.lbxQueryWord.Items.Count - 1
            If Me.lbxQueryWord.Items.Item(i) = Me.cmbFilterQueryWord.Text Then
                MsgBox("検索ワードが既に登録されています。", MsgBoxStyle.Critical, "警告")
                Exit Sub
            End If
        Next

        lbxQueryWord.Items.Add(cmbFilterQueryWord.Text)
    End Sub

    Private Sub btnQueryWordDel_Click(sender As System.Object, e As System.EventArgs) Handles btnQueryWordDel.Click
        If lbxQueryWord.SelectedItems.Count = 0 Then
            Exit Sub
        End If

        ' Walks the selection backwards because each Remove also drops that item from
        ' SelectedItems, which would shift the positions still to be visited.
        For i As Integer = Me.lbxQueryWord.SelectedItems.Count - 1 To 0 Step -1
            Me.lbxQueryWord.Items.Remove(Me.lbxQueryWord.SelectedItems.Item(i))
        Next

    End Sub

    Private Sub btnParamAdd_Click(sender As System.Object, e As System.EventArgs) Handles btnParamAdd.Click
        ' A row needs at least a command or a parameter; either may be empty on its own.
        If txbCommand.Text.Trim.Length = 0 AndAlso cmbParam.Text.Trim.Length = 0 Then
            MsgBox("パラメータが選択または入力されていません。", MsgBoxStyle.Critical, "警告")
            Exit Sub
        End If

        ' SelectedIndex is 0 or more only when one of the three listed parameter types is chosen,
        ' and only those need a prompt; freely typed text leaves it at -1.
        If cmbParam.SelectedIndex >= 0 AndAlso txbPrompt.Text.Trim.Length = 0 Then
            MsgBox("プロンプトが入力されていません。", MsgBoxStyle.Critical, "警告")
            Exit Sub
        End If

        Dim item As System.Windows.Forms.ListViewItem
        With Me.ListViewParam
            item = .Items.Add(.Items.Count + 1)
            item.SubItems.Add(txbCommand.Text)
            item.SubItems.Add(cmbParam.Text)
            ' The type column stores the radio button caption, not a code.
            If Me.rbNumber.Checked Then
                item.SubItems.Add(rbNumber.Text)
            Else
                item.SubItems.Add(rbString.Text)
            End If
            item.SubItems.Add(txbPrompt.Text)
        End With

        ' Resets the parameter, type and prompt for the next row but keeps the command text.
        cmbParam.SelectedIndex = -1
        rbString.Checked = True
        txbPrompt.Text = ""

    End Sub

    Private Sub btnParamDel_Click(sender As System.Object, e As System.EventArgs) Handles btnParamDel.Click
        Dim i As Integer

        For Each item As System.Windows.Forms.ListViewItem In ListViewParam.SelectedItems
            item.Remove()
        Next

        ' Restores consecutive numbers after removal: deleting row 2 of 1, 2, 3 leaves 1, 3, which
        ' becomes 1, 2.
        For i = 0 To ListViewParam.Items.Count - 1
            ListViewParam.Items.Item(i).Text = i + 1
        Next
    End Sub

    Private Sub btnSelectXmlFile_Click(sender As System.Object, e As System.EventArgs) Handles btnSelectXmlFile.Click
        Dim iPos As Integer
        Dim sfdg As New SaveFileDialog

        sfdg.FileName = ""
        sfdg.Filter = "XMLファイル(*.xml)|*.xml"
        sfdg.RestoreDirectory = True
        sfdg.AddExtension = True
        sfdg.Title = "出力先XMLファイルの指定"

        If sfdg.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then
            Exit Sub
        End If

        txbXmlFile.Text = sfdg.FileName

        ' Adds the extension when the name does not end in it, ignoring case: "out.txt" becomes
        ' "out.txt.xml", while "OUT.XML" is kept.
        iPos = txbXmlFile.Text.LastIndexOf(".")
        If txbXmlFile.Text.Substring(iPos).ToLower <> ".xml" Then
            txbXmlFile.Text &= ".xml"
        End If

    End Sub

    Private Sub btnSelectProgram_Click(sender As System.Object, e As System.EventArgs) Handles btnSelectProgram.Click
        Dim ofdg As New OpenFileDialog
        ofdg.RestoreDirectory = True
        ofdg.Filter = "全てのファイル(*.*)|*.*"

        If ofdg.ShowDialog(Me) <> DialogResult.OK Then
            Exit Sub
        End If

        txbProgram.Text = ofdg.FileName
    End Sub

    Private Sub btnExecute_Click(sender As System.Object, e As System.EventArgs) Handles btnExecute.Click
        ' Built from the current controls without the OK validation, so unsaved edits can be tried
        ' out directly.
        Dim Program As cTreeExtProgram = New cTreeExtProgram(txbName.Text)

        Program.QueryFolderName = Me.cmbQueryFolder.Text
        Program.OutPutXmlFile = Me.txbXmlFile.Text
        Program.MountDriveOnly = Me.cbMountDriveOnly.Checked
        Program.IncludeExDrive = Me.cbIncludeExDrive.Checked
        Program.ProgramKind = Me.cmbProgKind.SelectedIndex
        Program.Program = Me.txbProgram.Text
        Program.DisplayWindow = Me.cbDisplayWindow.Checked

        For Each strQueryWord As String In Me.lbxQueryWord.Items
            Program.m_listStrQueryWord.Add(strQueryWord)
        Next

        For Each item As System.Windows.Forms.ListViewItem In Me.ListViewParam.Items
            ' Each parameter is built from its list row, whose subitems are laid out as in Load
            ' and btnParamAdd.
            Dim cProgramParam As New cProgramParam(item)
            Program.m_listParams.Add(cProgramParam)
        Next

        Dim Manager As Manager = Me.Owner

        ' The root order of the Manager tree must hold: the computer at index 0 and the favourites at
        ' index 2.
        Dim nodeComputer As System.Windows.Forms.TreeNode = Manager.TreeView.Nodes().Item(0)
        Dim nodeFavoriteRoot As System.Windows.Forms.TreeNode = Manager.TreeView.Nodes().Item(2)

        ' Runs the temporary program with this dialog as the parent form, passing the favourites
        ' and computer nodes taken from the Manager tree.
        cExecute.ExecExtProg(Program, Me, nodeFavoriteRoot, nodeComputer)

    End Sub

End Class
