Imports System.Windows.Forms

Public Class frmEnvironmentDlg

    ''' <summary>
    ''' Sets the check box from the stored DisplayAssociateICON value each time the dialog loads, so
    ''' it opens showing what is saved.
    ''' </summary>
    Private Sub frmEnvironmentDlg_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.cbDisplayAssociateICON.Checked = My.Settings.DisplayAssociateICON
    End Sub

    ''' <summary>
    ''' Only OK stores the setting; Cancel leaves it as it was.
    ''' </summary>
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        My.Settings.DisplayAssociateICON = Me.cbDisplayAssociateICON.Checked
        ' DialogResult OK lets a ShowDialog caller tell that the new value was taken.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        ' Cancel returns DialogResult.Cancel and leaves My.Settings untouched.
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

End Class
