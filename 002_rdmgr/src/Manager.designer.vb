Partial Class Manager
    Inherits System.Windows.Forms.Form

    Friend WithEvents AboutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
End Class
