''' <summary>
''' Holds the TreeNode given at construction and exposes it read-only as tvNodeParent.
''' </summary>
Class cLvItem
    Private m_tvNodeParent As TreeNode
    Public Sub New(ByVal tvNodeParent As TreeNode)
        m_tvNodeParent = tvNodeParent
    End Sub
    Public ReadOnly Property tvNodeParent() As TreeNode
        Get
            Return m_tvNodeParent
        End Get
    End Property
End Class
