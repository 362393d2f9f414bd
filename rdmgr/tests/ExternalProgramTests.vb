Imports System.Xml

''' <summary>
''' External program definitions and runs (job 9).
''' </summary>
Public Class ExternalProgramTests

    ''' <summary>
    ''' Reads the names from the root node's stored program list, while Rows reads what the list
    ''' view shows.
    ''' </summary>
    Private Shared Function Programs(ByVal form As Manager) As String()
        Return DirectCast(form.TreeView.Nodes(3).Tag, cTreeExtProgRoot).m_listPrograms.Select(Function(p) p.Name).ToArray()
    End Function

    ''' <summary>
    ''' Clearing first leaves exactly one row selected, so a command acts on that row alone.
    ''' </summary>
    Private Shared Sub SelectRow(ByVal form As Manager, ByVal nIndex As Integer)
        form.ListView.SelectedItems.Clear()
        form.ListView.Items(nIndex).Selected = True
    End Sub

    ''' <summary>
    ''' Fills the edit dialog as a user would for a program on the favourites folder 音楽. Without a
    ''' program the kind is 実行しない and the program box stays as the dialog leaves it.
    ''' </summary>
    Private Shared Sub FillDialog(ByVal dlg As frmExtProgEditDlg, ByVal strName As String, ByVal strXmlFile As String, Optional ByVal strProgram As String = Nothing)
        dlg.txbName.Text = strName
        dlg.cmbQueryFolder.SelectedIndex = 1
        dlg.txbXmlFile.Text = strXmlFile
        dlg.cmbProgKind.SelectedItem = If(strProgram Is Nothing, "実行しない", "バッチ")
        If strProgram IsNot Nothing Then dlg.txbProgram.Text = strProgram
        ' MountDriveOnly is off, so a run is not limited to attached drives, and none are attached
        ' here.
        dlg.cbMountDriveOnly.Checked = False
    End Sub

    ''' <summary>
    ''' Returns one entry per QUERY element of a run's output, as QueryText:names, where the names
    ''' are its FILE names joined by commas; a query without files gives just QueryText:.
    ''' </summary>
    Private Shared Function QueryFiles(ByVal strXmlFile As String) As String()
        Dim xmlDoc As New XmlDocument
        xmlDoc.Load(strXmlFile)
        Return xmlDoc.SelectNodes("/DOC/QUERY").Cast(Of XmlElement) _
            .Select(Function(q) q.GetAttribute("QueryText") & ":" & String.Join(",", q.SelectNodes("FILE/@FileName").Cast(Of XmlNode).Select(Function(a) a.Value))).ToArray()
    End Function

    <Fact>
    Public Sub AddEditAndDeleteAreKeptInTheCatalogue()
        Dim form As Manager = StartManager(Catalogs.Version2)
        ' Selecting the external-programs root lists the two programs from the catalogue.
        form.TreeView.SelectedNode = form.TreeView.Nodes(3)
        Assert.Equal("2個の外部プログラム", form.ToolStripStatusLabel1.Text)

        OnDialog("frmExtProgEditDlg", Sub(dlg)
                                          FillDialog(DirectCast(dlg, frmExtProgEditDlg), "書き出し", "out.xml", "C:\tools\viewer.exe")
                                          DirectCast(dlg, frmExtProgEditDlg).OK_Button.PerformClick()
                                      End Sub)
        ' The handler fills and confirms the edit dialog once it opens; Add appends the new
        ' program at the end of both the model and the list.
        form.ToolStripMenuExtProgAdd.PerformClick()
        Assert.Equal(New String() {"一覧", "検索語", "書き出し"}, Programs(form))
        Assert.Equal(New String() {"一覧", "検索語", "書き出し"}, Rows(form).ToArray())

        SelectRow(form, 2)
        OnDialog("frmExtProgEditDlg", Sub(dlg)
                                          DirectCast(dlg, frmExtProgEditDlg).txbName.Text = "改名"
                                          DirectCast(dlg, frmExtProgEditDlg).OK_Button.PerformClick()
                                      End Sub)
        ' Edit works on the selected row and renames it in place.
        form.ToolStripMenuExtProgEdit.PerformClick()
        Assert.Equal("改名", form.ListView.Items(2).Text)
        Assert.Equal(New String() {"一覧", "検索語", "改名"}, Programs(form))

        SelectRow(form, 0)
        ' Deletion asks first, and OK confirms it.
        OnMessageBox(DialogResult.OK)
        form.ToolStripMenuExtProgDel.PerformClick()
        Assert.Equal(New String() {"検索語", "改名"}, Programs(form))
        ' Selecting another root and then coming back rebuilds the list from the model, showing
        ' that the two agree.
        form.TreeView.SelectedNode = form.TreeView.Nodes(0)
        form.TreeView.SelectedNode = form.TreeView.Nodes(3)
        Assert.Equal(New String() {"検索語", "改名"}, Rows(form).ToArray())
        Assert.Equal("2個の外部プログラム", form.ToolStripStatusLabel1.Text)
        ' Closing saves the catalogue, and the EXTPROG order in the file matches the model.
        form.Close()

        Dim xmlDoc As New XmlDocument
        xmlDoc.Load(Manager.CatalogFileName)
        Assert.Equal(New String() {"検索語", "改名"}, xmlDoc.SelectNodes("/DOC/EXTPROGROOT/EXTPROG/@Name").Cast(Of XmlNode).Select(Function(a) a.Value).ToArray())
    End Sub

    <Fact>
    Public Sub DropReordersThePrograms()
        Dim form As Manager = StartManager(Catalogs.Version2)
        form.TreeView.SelectedNode = form.TreeView.Nodes(3)
        SelectRow(form, 1)
        ' Dropping the selected second row onto the centre of the first with Move puts it first.
        DropOn(form.ListView, Center(form.ListView.Items(0).Bounds), form.ListView.SelectedItems, DragDropEffects.Move)
        Assert.Equal(New String() {"検索語", "一覧"}, Rows(form).ToArray())
        form.Close()

        ' A new Manager reads the saved file, so the new order survived the close.
        form = New Manager()
        form.Show()
        Assert.Equal(New String() {"検索語", "一覧"}, Programs(form))
        form.Close()
    End Sub

    <Fact>
    Public Sub RunWithoutProgramWritesTheMatchesOfAFolderOrOfWords()
        Dim strXmlFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xml")
        ' Replace hits both EXTPROG entries, so both programs write the same file, and each run
        ' overwrites it.
        Dim form As Manager = StartManager(Catalogs.Version2.Replace("XmlFile=""""", "XmlFile=""" & strXmlFile & """"))
        Try
            form.TreeView.SelectedNode = form.TreeView.Nodes(3)
            ' The favourites folder 音楽: broken BACKUP and excluded ARCHIVE are left out.
            Dim item As ListViewItem = form.ListView.Items(0)
            ' The double-click runs the first program over favourites folder 音楽.
            CallPrivate(form.ListView, "OnMouseDoubleClick", New MouseEventArgs(MouseButtons.Left, 2, Center(item.Bounds).X, Center(item.Bounds).Y, 0))
            ' mp3$ is searched anew in the catalogue, which leaves out gone.mp3 (a saved hit
            ' only), BACKUP's song.mp3 (broken) and ARCHIVE's old.mp3; ^music$ lists no file.
            Assert.Equal(New String() {"mp3$:song.mp3,other.mp3", "^music$:"}, QueryFiles(strXmlFile))

            ' A word list; this program takes excluded drives in.
            SelectRow(form, 1)
            ' IncludeExDrive takes in the excluded ARCHIVE, where song.wav is the only .wav file.
            form.ToolStripMenuExtProgExec.PerformClick()
            Assert.Equal(New String() {"\.wav$:song.wav"}, QueryFiles(strXmlFile))

            ' Attached drives only: none is attached here.
            DirectCast(form.ListView.Items(1).Tag, cTreeExtProgram).MountDriveOnly = True
            form.ToolStripMenuExtProgExec.PerformClick()
            ' The query still appears in the output, with no files.
            Assert.Equal(New String() {"\.wav$:"}, QueryFiles(strXmlFile))
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub DialogRunButtonRunsWhatTheDialogHolds()
        Dim strXmlFile As String = Path.Combine(NewDataFolder(), "run.xml")
        Dim form As Manager = StartManager(Catalogs.Version2)
        Try
            form.TreeView.SelectedNode = form.TreeView.Nodes(3)
            OnDialog("frmExtProgEditDlg", Sub(dlg)
                                              FillDialog(DirectCast(dlg, frmExtProgEditDlg), "試し", strXmlFile)
                                              ' Run uses the dialog's current values without
                                              ' storing them; Cancel then drops the program, so
                                              ' two remain.
                                              DirectCast(dlg, frmExtProgEditDlg).btnExecute.PerformClick()
                                              DirectCast(dlg, frmExtProgEditDlg).Cancel_Button.PerformClick()
                                          End Sub)
            ' Nothing is started, so no start error is shown.
            Dim strError As String = Nothing
            ' The timer is stopped once the command returns, so only a box shown during the
            ' command would be recorded.
            Dim timerError As Timer = OnMessageBox(DialogResult.OK, Sub(s) strError = s)
            form.ToolStripMenuExtProgAdd.PerformClick()
            timerError.Stop()
            Assert.Null(strError)
            Assert.Equal(New String() {"mp3$:song.mp3,other.mp3", "^music$:"}, QueryFiles(strXmlFile))
            Assert.Equal(2, Programs(form).Length)
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub RunStartsTheProgramWithTheEnteredParameters()
        Dim strFolder As String = NewDataFolder()
        Dim strScript As String = Path.Combine(strFolder, "prog.sh")
        ' The script writes each argument on its own line, which shows how the command line was
        ' split; chmod makes it runnable through its /bin/sh line.
        File.WriteAllText(strScript, "#!/bin/sh" & vbLf & "printf '%s\n' ""$@"" > """ & strFolder & "/args.txt""" & vbLf)
        Diagnostics.Process.Start("chmod", "+x " & strScript).WaitForExit()
        Dim form As Manager = StartManager(Catalogs.Version2)
        Try
            form.TreeView.SelectedNode = form.TreeView.Nodes(3)
            OnDialog("frmExtProgEditDlg", Sub(dlgForm)
                                              Dim dlg As frmExtProgEditDlg = DirectCast(dlgForm, frmExtProgEditDlg)
                                              FillDialog(dlg, "スクリプト", Path.Combine(strFolder, "m.xml"), strScript)
                                              ' -n with a trailing space and parameter kind 0 asks
                                              ' for a number under the prompt 回数 when run.
                                              dlg.txbCommand.Text = "-n "
                                              dlg.cmbParam.SelectedIndex = 0
                                              dlg.rbNumber.Checked = True
                                              dlg.txbPrompt.Text = "回数"
                                              dlg.btnParamAdd.PerformClick()
                                              ' --all reaches the program as one argument with
                                              ' nothing after it.
                                              dlg.txbCommand.Text = "--all"
                                              dlg.btnParamAdd.PerformClick()
                                              dlg.txbCommand.Text = "-d "
                                              ' Parameter kind 1 with the prompt 出力先 asks for a
                                              ' folder when run.
                                              dlg.cmbParam.SelectedIndex = 1
                                              dlg.txbPrompt.Text = "出力先"
                                              dlg.btnParamAdd.PerformClick()
                                              dlg.OK_Button.PerformClick()
                                          End Sub)
            form.ToolStripMenuExtProgAdd.PerformClick()

            SelectRow(form, 2)
            Dim strPrompt As String = Nothing
            OnDialog("frmExecInputDlg", Sub(dlgForm)
                                            Dim dlg As frmExecInputDlg = DirectCast(dlgForm, frmExecInputDlg)
                                            ' Captures the prompt shown for the number parameter.
                                            strPrompt = dlg.lblPrompt.Text
                                            dlg.rtxbNumber.Text = "12"
                                            dlg.OK_Button.PerformClick()
                                        End Sub)
            ' A chosen folder whose name holds a space stays one argument.
            Dim strOut As String = Directory.CreateDirectory(Path.Combine(strFolder, "out dir")).FullName
            OnDialog("DialogForm", Sub(dlgForm)
                                       ' The folder dialog is reached through its private owner
                                       ' field to set the path, and then its OK button is clicked.
                                       DirectCast(GetPrivate(dlgForm, "owner"), FolderBrowserDialog).SelectedPath = strOut
                                       dlgForm.Controls.OfType(Of Button).First(Function(b) b.Text = "OK").PerformClick()
                                   End Sub)
            ' The run asks for both values, writes m.xml and starts the script.
            form.ToolStripMenuExtProgExec.PerformClick()
            Assert.Equal("回数", strPrompt)
            Assert.True(File.Exists(Path.Combine(strFolder, "m.xml")))
            Dim strArgs As String = Path.Combine(strFolder, "args.txt")
            ' The script runs in its own process, so the test polls for args.txt for up to 20
            ' seconds.
            Dim timeout As DateTime = DateTime.Now.AddSeconds(20)
            While Not File.Exists(strArgs) AndAlso DateTime.Now < timeout
                Threading.Thread.Sleep(100)
            End While
            ' An extra pause lets the script finish writing after the file appears.
            Threading.Thread.Sleep(200)
            ' Each command text splits from its value at the trailing space, giving -n then 12,
            ' while the folder name with a space stays whole.
            Assert.Equal(New String() {"-n", "12", "--all", "-d", strOut}, File.ReadAllLines(strArgs))
        Finally
            form.Close()
        End Try
    End Sub

End Class
