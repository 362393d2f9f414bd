''' <summary>
''' Options, About, Select all, Copy name (job 11) and the plug-ins (job 10).
''' </summary>
Public Class WindowTests

    <Fact>
    Public Sub OptionsStoreTheIconSettingOnlyOnOk()
        Dim form As Manager = StartManager(Catalogs.Version2)
        ' The default settings instance is shared by every test, so Finally puts the icon flag
        ' back to True.
        Dim settings As Global.rdmgr.My.MySettings = Global.rdmgr.My.MySettings.Default
        Try
            settings.DisplayAssociateICON = True
            Dim bShown As Boolean = False
            ' The dialog is modal, so its handler is armed before the menu click; it reads the
            ' checkbox before changing it, so bShown holds the value the dialog loaded.
            OnDialog("frmEnvironmentDlg", Sub(dlg)
                                              Dim env As frmEnvironmentDlg = DirectCast(dlg, frmEnvironmentDlg)
                                              bShown = env.cbDisplayAssociateICON.Checked
                                              env.cbDisplayAssociateICON.Checked = False
                                              env.Cancel_Button.PerformClick()
                                          End Sub)
            form.ToolStripMenuItemOptions.PerformClick()
            Assert.True(bShown)
            ' Cancel must leave both the stored setting and the form's g_bUseIconImage unchanged,
            ' even though the box was unchecked.
            Assert.True(settings.DisplayAssociateICON)
            Assert.True(CBool(GetPrivate(form, "g_bUseIconImage")))

            OnDialog("frmEnvironmentDlg", Sub(dlg)
                                              Dim env As frmEnvironmentDlg = DirectCast(dlg, frmEnvironmentDlg)
                                              env.cbDisplayAssociateICON.Checked = False
                                              env.OK_Button.PerformClick()
                                          End Sub)
            form.ToolStripMenuItemOptions.PerformClick()
            ' OK is what writes the unchecked value into the settings and the form's field.
            Assert.False(settings.DisplayAssociateICON)
            Assert.False(CBool(GetPrivate(form, "g_bUseIconImage")))
        Finally
            settings.DisplayAssociateICON = True
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub AboutShowsTheApplicationInfo()
        Dim form As Manager = StartManager()
        Try
            Dim strShown As String = Nothing
            OnDialog("frmAboutBox", Sub(dlg)
                                        Dim about As frmAboutBox = DirectCast(dlg, frmAboutBox)
                                        strShown = about.LabelProductName.Text & "|" & about.LabelVersion.Text & "|" & about.LabelCopyright.Text
                                        about.OKButton.PerformClick()
                                    End Sub)
            form.AboutToolStripMenuItem.PerformClick()
            ' The three labels are joined with "|" so one assertion checks them all.
            Assert.Equal("rdmgr|バージョン 2.0.0.0|Copyright (C) rdmgr", strShown)
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub SelectAllAndCopyName()
        Dim form As Manager = StartManager(Catalogs.Version2)
        Try
            form.SelectAllToolStripMenuItem.PerformClick()
            ' Select all selects each of the three rows the catalogue fills the list with.
            Assert.Equal(3, form.ListView.SelectedItems.Count)
            form.ListView.SelectedItems.Clear()
            form.ListView.Items(1).Selected = True
            ' With only the second row selected, its name is what reaches the clipboard.
            form.LvToolStripMenuItemNameCopy.PerformClick()
            Assert.Equal("BACKUP", Clipboard.GetText())
        Finally
            form.Close()
        End Try
    End Sub

    <Fact>
    Public Sub NumberBoxTakesOnlyItsCharacters()
        Dim box As New restrictedTextBox()
        box.PermitChars = "0123456789".ToCharArray()
        For Each chTyped As Char In New Char() {"7"c, "x"c, ChrW(8)}
            Dim e As New KeyPressEventArgs(chTyped)
            CallPrivate(box, "OnKeyPress", e)
            ' Only "x" is marked handled: "7" is in PermitChars, and ChrW(8), a backspace, is let
            ' through although it is not listed.
            Assert.Equal(chTyped = "x"c, e.Handled)
        Next
    End Sub

    <Fact>
    Public Sub ExamplePluginIsListedAndRunsThroughTheHost()
        Dim form As Manager = StartManager(Catalogs.Version2)
        Try
            ' The plug-in list opens with the example plug-in already chosen, so the run button
            ' starts it.
            Assert.Equal("表示中の行数", form.cbxPlugins.Text)
            form.btnRunPlugin.PerformClick()
            ' The plug-in reports through the host's status bar, and the count it gives matches
            ' the three rows on display.
            Assert.Equal("3行を表示しています", form.ToolStripStatusLabel1.Text)
        Finally
            form.Close()
        End Try
    End Sub

End Class
