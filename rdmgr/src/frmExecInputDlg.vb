' Modal dialog that shows a prompt and collects one text answer, using rtxbNumber when the type is
' "数字" and txbString otherwise. Load shows one box, Activated focuses it, and OK copies its text
' into Value before closing; after Cancel, Value stays empty.
Imports System.Windows.Forms

Public Class frmExecInputDlg
    Private m_strType As String
    Private m_strValue As String
    Private m_strPrompt As String

    Public ReadOnly Property Value() As String
        Get
            Return m_strValue
        End Get
    End Property

    Public Sub New(ByVal strType As String, ByVal strPrompt As String)

        ' この呼び出しは、デザイナーで必要です。
        m_strType = strType
        m_strPrompt = strPrompt
        m_strValue = ""
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化処理を追加します。

    End Sub

    Private Sub frmExecInputDlg_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.lblPrompt.Text = m_strPrompt
        If m_strType = "数字" Then
            Me.txbString.Visible = False
        Else
            ' txbString takes rtxbNumber's position so the answer box sits in the same spot
            ' whichever type is used.
            Me.txbString.Top = Me.rtxbNumber.Top
            Me.txbString.Left = Me.rtxbNumber.Left
            Me.rtxbNumber.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Focus is reset on each activation, not only the first.
    ''' </summary>
    Private Sub frmExecInputDlg_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        If m_strType = "数字" Then
            Me.rtxbNumber.Focus()
        Else
            Me.txbString.Focus()
        End If
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        If m_strType = "数字" Then
            m_strValue = Me.rtxbNumber.Text
        Else
            m_strValue = Me.txbString.Text
        End If
        ' A ShowDialog caller sees OK here and should read Value afterwards.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

End Class
