<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmExtProgEditDlg
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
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

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.cmbProgKind = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cmbQueryFolder = New System.Windows.Forms.ComboBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cmbFilterQueryFolder = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txbProgram = New System.Windows.Forms.TextBox()
        Me.btnSelectProgram = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.lbxQueryWord = New System.Windows.Forms.ListBox()
        Me.btnQueryWordDel = New System.Windows.Forms.Button()
        Me.btnCopyToQueryWord = New System.Windows.Forms.Button()
        Me.btnSelectXmlFile = New System.Windows.Forms.Button()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.cmbFilterQueryWord = New System.Windows.Forms.ComboBox()
        Me.txbXmlFile = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.btnExecute = New System.Windows.Forms.Button()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.txbName = New System.Windows.Forms.TextBox()
        Me.cbDisplayWindow = New System.Windows.Forms.CheckBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.ListViewParam = New System.Windows.Forms.ListView()
        Me.cmbParam = New System.Windows.Forms.ComboBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.rbNumber = New System.Windows.Forms.RadioButton()
        Me.rbString = New System.Windows.Forms.RadioButton()
        Me.btnParamAdd = New System.Windows.Forms.Button()
        Me.btnParamDel = New System.Windows.Forms.Button()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.txbPrompt = New System.Windows.Forms.TextBox()
        Me.txbCommand = New System.Windows.Forms.TextBox()
        Me.cbMountDriveOnly = New System.Windows.Forms.CheckBox()
        Me.cbIncludeExDrive = New System.Windows.Forms.CheckBox()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(410, 539)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 1
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(146, 27)
        Me.TableLayoutPanel1.TabIndex = 0
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(3, 3)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(67, 21)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Location = New System.Drawing.Point(76, 3)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 21)
        Me.Cancel_Button.TabIndex = 1
        Me.Cancel_Button.Text = "キャンセル"
        '
        'cmbProgKind
        '
        Me.cmbProgKind.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbProgKind.FormattingEnabled = True
        Me.cmbProgKind.Location = New System.Drawing.Point(128, 284)
        Me.cmbProgKind.Name = "cmbProgKind"
        Me.cmbProgKind.Size = New System.Drawing.Size(121, 20)
        Me.cmbProgKind.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(32, 287)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(74, 12)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "プログラム種類"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(6, 27)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(64, 12)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "検索フォルダ"
        '
        'cmbQueryFolder
        '
        Me.cmbQueryFolder.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbQueryFolder.FormattingEnabled = True
        Me.cmbQueryFolder.Location = New System.Drawing.Point(102, 24)
        Me.cmbQueryFolder.Name = "cmbQueryFolder"
        Me.cmbQueryFolder.Size = New System.Drawing.Size(195, 20)
        Me.cmbQueryFolder.TabIndex = 1
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(6, 56)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(41, 12)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "検索語"
        '
        'cmbFilterQueryFolder
        '
        Me.cmbFilterQueryFolder.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbFilterQueryFolder.FormattingEnabled = True
        Me.cmbFilterQueryFolder.Location = New System.Drawing.Point(406, 59)
        Me.cmbFilterQueryFolder.Name = "cmbFilterQueryFolder"
        Me.cmbFilterQueryFolder.Size = New System.Drawing.Size(105, 20)
        Me.cmbFilterQueryFolder.TabIndex = 1
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(32, 317)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(74, 12)
        Me.Label4.TabIndex = 2
        Me.Label4.Text = "外部プログラム"
        '
        'txbProgram
        '
        Me.txbProgram.Location = New System.Drawing.Point(128, 314)
        Me.txbProgram.Name = "txbProgram"
        Me.txbProgram.ReadOnly = True
        Me.txbProgram.Size = New System.Drawing.Size(337, 19)
        Me.txbProgram.TabIndex = 3
        '
        'btnSelectProgram
        '
        Me.btnSelectProgram.Location = New System.Drawing.Point(471, 312)
        Me.btnSelectProgram.Name = "btnSelectProgram"
        Me.btnSelectProgram.Size = New System.Drawing.Size(75, 23)
        Me.btnSelectProgram.TabIndex = 4
        Me.btnSelectProgram.Text = "参照"
        Me.btnSelectProgram.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cbIncludeExDrive)
        Me.GroupBox1.Controls.Add(Me.cbMountDriveOnly)
        Me.GroupBox1.Controls.Add(Me.lbxQueryWord)
        Me.GroupBox1.Controls.Add(Me.cmbQueryFolder)
        Me.GroupBox1.Controls.Add(Me.btnQueryWordDel)
        Me.GroupBox1.Controls.Add(Me.btnCopyToQueryWord)
        Me.GroupBox1.Controls.Add(Me.btnSelectXmlFile)
        Me.GroupBox1.Controls.Add(Me.Label9)
        Me.GroupBox1.Controls.Add(Me.cmbFilterQueryWord)
        Me.GroupBox1.Controls.Add(Me.cmbFilterQueryFolder)
        Me.GroupBox1.Controls.Add(Me.txbXmlFile)
        Me.GroupBox1.Controls.Add(Me.Label8)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.Label7)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Location = New System.Drawing.Point(26, 44)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(526, 198)
        Me.GroupBox1.TabIndex = 5
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "検索"
        '
        'lbxQueryWord
        '
        Me.lbxQueryWord.FormattingEnabled = True
        Me.lbxQueryWord.ItemHeight = 12
        Me.lbxQueryWord.Location = New System.Drawing.Point(102, 56)
        Me.lbxQueryWord.Name = "lbxQueryWord"
        Me.lbxQueryWord.Size = New System.Drawing.Size(173, 76)
        Me.lbxQueryWord.TabIndex = 5
        '
        'btnQueryWordDel
        '
        Me.btnQueryWordDel.Location = New System.Drawing.Point(286, 111)
        Me.btnQueryWordDel.Name = "btnQueryWordDel"
        Me.btnQueryWordDel.Size = New System.Drawing.Size(49, 23)
        Me.btnQueryWordDel.TabIndex = 4
        Me.btnQueryWordDel.Text = "削除"
        Me.btnQueryWordDel.UseVisualStyleBackColor = True
        '
        'btnCopyToQueryWord
        '
        Me.btnCopyToQueryWord.Location = New System.Drawing.Point(286, 82)
        Me.btnCopyToQueryWord.Name = "btnCopyToQueryWord"
        Me.btnCopyToQueryWord.Size = New System.Drawing.Size(27, 23)
        Me.btnCopyToQueryWord.TabIndex = 4
        Me.btnCopyToQueryWord.Text = "←"
        Me.btnCopyToQueryWord.UseVisualStyleBackColor = True
        '
        'btnSelectXmlFile
        '
        Me.btnSelectXmlFile.Location = New System.Drawing.Point(445, 148)
        Me.btnSelectXmlFile.Name = "btnSelectXmlFile"
        Me.btnSelectXmlFile.Size = New System.Drawing.Size(75, 23)
        Me.btnSelectXmlFile.TabIndex = 4
        Me.btnSelectXmlFile.Text = "参照"
        Me.btnSelectXmlFile.UseVisualStyleBackColor = True
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(341, 116)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(167, 12)
        Me.Label9.TabIndex = 2
        Me.Label9.Text = "検索ワードは直接入力可能です。"
        '
        'cmbFilterQueryWord
        '
        Me.cmbFilterQueryWord.FormattingEnabled = True
        Me.cmbFilterQueryWord.Location = New System.Drawing.Point(406, 84)
        Me.cmbFilterQueryWord.Name = "cmbFilterQueryWord"
        Me.cmbFilterQueryWord.Size = New System.Drawing.Size(105, 20)
        Me.cmbFilterQueryWord.TabIndex = 1
        '
        'txbXmlFile
        '
        Me.txbXmlFile.Location = New System.Drawing.Point(102, 150)
        Me.txbXmlFile.Name = "txbXmlFile"
        Me.txbXmlFile.ReadOnly = True
        Me.txbXmlFile.Size = New System.Drawing.Size(337, 19)
        Me.txbXmlFile.TabIndex = 3
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(336, 87)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(57, 12)
        Me.Label8.TabIndex = 2
        Me.Label8.Text = "検索ワード"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(336, 62)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(64, 12)
        Me.Label6.TabIndex = 2
        Me.Label6.Text = "検索フォルダ"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(6, 153)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(41, 12)
        Me.Label7.TabIndex = 2
        Me.Label7.Text = "出力先"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(24, 255)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(333, 12)
        Me.Label5.TabIndex = 2
        Me.Label5.Text = "検索結果をxmlファイルとして出力後、以下のプログラムが起動します。"
        '
        'btnExecute
        '
        Me.btnExecute.Location = New System.Drawing.Point(30, 542)
        Me.btnExecute.Name = "btnExecute"
        Me.btnExecute.Size = New System.Drawing.Size(75, 23)
        Me.btnExecute.TabIndex = 4
        Me.btnExecute.Text = "実行"
        Me.btnExecute.UseVisualStyleBackColor = True
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(22, 15)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(29, 12)
        Me.Label10.TabIndex = 2
        Me.Label10.Text = "名称"
        '
        'txbName
        '
        Me.txbName.Location = New System.Drawing.Point(58, 12)
        Me.txbName.Name = "txbName"
        Me.txbName.Size = New System.Drawing.Size(195, 19)
        Me.txbName.TabIndex = 3
        '
        'cbDisplayWindow
        '
        Me.cbDisplayWindow.AutoSize = True
        Me.cbDisplayWindow.Location = New System.Drawing.Point(274, 286)
        Me.cbDisplayWindow.Name = "cbDisplayWindow"
        Me.cbDisplayWindow.Size = New System.Drawing.Size(148, 16)
        Me.cbDisplayWindow.TabIndex = 6
        Me.cbDisplayWindow.Text = "Windowを表示する(バッチ)"
        Me.cbDisplayWindow.UseVisualStyleBackColor = True
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(32, 365)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(49, 12)
        Me.Label12.TabIndex = 2
        Me.Label12.Text = "パラメータ"
        '
        'ListViewParam
        '
        Me.ListViewParam.Location = New System.Drawing.Point(128, 451)
        Me.ListViewParam.Name = "ListViewParam"
        Me.ListViewParam.Size = New System.Drawing.Size(424, 77)
        Me.ListViewParam.TabIndex = 7
        Me.ListViewParam.UseCompatibleStateImageBehavior = False
        '
        'cmbParam
        '
        Me.cmbParam.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbParam.FormattingEnabled = True
        Me.cmbParam.Location = New System.Drawing.Point(234, 367)
        Me.cmbParam.Name = "cmbParam"
        Me.cmbParam.Size = New System.Drawing.Size(105, 20)
        Me.cmbParam.TabIndex = 1
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.rbNumber)
        Me.GroupBox2.Controls.Add(Me.rbString)
        Me.GroupBox2.Location = New System.Drawing.Point(345, 347)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(120, 43)
        Me.GroupBox2.TabIndex = 8
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "タイプ"
        '
        'rbNumber
        '
        Me.rbNumber.AutoSize = True
        Me.rbNumber.Location = New System.Drawing.Point(59, 21)
        Me.rbNumber.Name = "rbNumber"
        Me.rbNumber.Size = New System.Drawing.Size(47, 16)
        Me.rbNumber.TabIndex = 0
        Me.rbNumber.TabStop = True
        Me.rbNumber.Text = "数字"
        Me.rbNumber.UseVisualStyleBackColor = True
        '
        'rbString
        '
        Me.rbString.AutoSize = True
        Me.rbString.Location = New System.Drawing.Point(6, 21)
        Me.rbString.Name = "rbString"
        Me.rbString.Size = New System.Drawing.Size(47, 16)
        Me.rbString.TabIndex = 0
        Me.rbString.TabStop = True
        Me.rbString.Text = "文字"
        Me.rbString.UseVisualStyleBackColor = True
        '
        'btnParamAdd
        '
        Me.btnParamAdd.Location = New System.Drawing.Point(145, 422)
        Me.btnParamAdd.Name = "btnParamAdd"
        Me.btnParamAdd.Size = New System.Drawing.Size(27, 23)
        Me.btnParamAdd.TabIndex = 4
        Me.btnParamAdd.Text = "↓"
        Me.btnParamAdd.UseVisualStyleBackColor = True
        '
        'btnParamDel
        '
        Me.btnParamDel.Location = New System.Drawing.Point(183, 422)
        Me.btnParamDel.Name = "btnParamDel"
        Me.btnParamDel.Size = New System.Drawing.Size(49, 23)
        Me.btnParamDel.TabIndex = 4
        Me.btnParamDel.Text = "削除"
        Me.btnParamDel.UseVisualStyleBackColor = True
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(71, 399)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(49, 12)
        Me.Label11.TabIndex = 2
        Me.Label11.Text = "プロンプト"
        '
        'txbPrompt
        '
        Me.txbPrompt.Location = New System.Drawing.Point(128, 397)
        Me.txbPrompt.Name = "txbPrompt"
        Me.txbPrompt.Size = New System.Drawing.Size(426, 19)
        Me.txbPrompt.TabIndex = 9
        '
        'txbCommand
        '
        Me.txbCommand.Location = New System.Drawing.Point(128, 367)
        Me.txbCommand.Name = "txbCommand"
        Me.txbCommand.Size = New System.Drawing.Size(100, 19)
        Me.txbCommand.TabIndex = 10
        '
        'cbMountDriveOnly
        '
        Me.cbMountDriveOnly.AutoSize = True
        Me.cbMountDriveOnly.Location = New System.Drawing.Point(102, 176)
        Me.cbMountDriveOnly.Name = "cbMountDriveOnly"
        Me.cbMountDriveOnly.Size = New System.Drawing.Size(156, 16)
        Me.cbMountDriveOnly.TabIndex = 6
        Me.cbMountDriveOnly.Text = "接続されたドライブのみ対象"
        Me.cbMountDriveOnly.UseVisualStyleBackColor = True
        '
        'cbIncludeExDrive
        '
        Me.cbIncludeExDrive.AutoSize = True
        Me.cbIncludeExDrive.Location = New System.Drawing.Point(287, 176)
        Me.cbIncludeExDrive.Name = "cbIncludeExDrive"
        Me.cbIncludeExDrive.Size = New System.Drawing.Size(150, 16)
        Me.cbIncludeExDrive.TabIndex = 6
        Me.cbIncludeExDrive.Text = "検索対象外ドライブを含む"
        Me.cbIncludeExDrive.UseVisualStyleBackColor = True
        '
        'frmExtProgEditDlg
        '
        Me.AcceptButton = Me.OK_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel_Button
        Me.ClientSize = New System.Drawing.Size(568, 577)
        Me.Controls.Add(Me.txbCommand)
        Me.Controls.Add(Me.txbPrompt)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.ListViewParam)
        Me.Controls.Add(Me.cbDisplayWindow)
        Me.Controls.Add(Me.btnParamDel)
        Me.Controls.Add(Me.btnParamAdd)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.btnExecute)
        Me.Controls.Add(Me.btnSelectProgram)
        Me.Controls.Add(Me.txbName)
        Me.Controls.Add(Me.cmbParam)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.txbProgram)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cmbProgKind)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmExtProgEditDlg"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "外部プログラム設定"
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents cmbProgKind As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cmbQueryFolder As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cmbFilterQueryFolder As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txbProgram As System.Windows.Forms.TextBox
    Friend WithEvents btnSelectProgram As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents lbxQueryWord As System.Windows.Forms.ListBox
    Friend WithEvents btnCopyToQueryWord As System.Windows.Forms.Button
    Friend WithEvents btnSelectXmlFile As System.Windows.Forms.Button
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents cmbFilterQueryWord As System.Windows.Forms.ComboBox
    Friend WithEvents txbXmlFile As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents btnExecute As System.Windows.Forms.Button
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents txbName As System.Windows.Forms.TextBox
    Friend WithEvents btnQueryWordDel As System.Windows.Forms.Button
    Friend WithEvents cbDisplayWindow As System.Windows.Forms.CheckBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents ListViewParam As System.Windows.Forms.ListView
    Friend WithEvents cmbParam As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents rbNumber As System.Windows.Forms.RadioButton
    Friend WithEvents rbString As System.Windows.Forms.RadioButton
    Friend WithEvents btnParamAdd As System.Windows.Forms.Button
    Friend WithEvents btnParamDel As System.Windows.Forms.Button
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txbPrompt As System.Windows.Forms.TextBox
    Friend WithEvents txbCommand As System.Windows.Forms.TextBox
    Friend WithEvents cbIncludeExDrive As System.Windows.Forms.CheckBox
    Friend WithEvents cbMountDriveOnly As System.Windows.Forms.CheckBox
End Class
