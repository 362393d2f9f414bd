''' <summary>
''' A text box that takes from the keyboard only the characters in PermitChars. Control keys such as
''' Backspace still pass.
''' </summary>
Public Class restrictedTextBox
    Inherits System.Windows.Forms.TextBox

    Private m_PermitChars As Char() = New Char() {}

    Public Property PermitChars() As Char()
        Get
            Return m_PermitChars
        End Get
        Set(ByVal value As Char())
            m_PermitChars = value
        End Set
    End Property

    Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        If Not Char.IsControl(e.KeyChar) AndAlso Array.IndexOf(m_PermitChars, e.KeyChar) < 0 Then
            e.Handled = True
        End If
        MyBase.OnKeyPress(e)
    End Sub
End Class
