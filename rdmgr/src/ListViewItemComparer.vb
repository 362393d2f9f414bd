' Orders ListView rows for sorting. Rows whose ImageKey is LvImg.CLOSEFOLDER are grouped ahead of
' or behind all other rows according to the direction flag. Remaining pairs are compared on the
' text of one subitem column, either as case-insensitive strings or as whole numbers. The column,
' direction and mode live in fields set by the constructors and the Direction and Type properties,
' and Compare reads them on every call.
Imports System.Collections


Class ListViewItemComparer
    Implements IComparer

    Private m_col As Integer
    Private m_Direction As Boolean
    ''' <summary>
    ''' Only the parameterless constructor sets this; the column constructors leave it at Integer's
    ''' default of 0 until Type is assigned.
    ''' </summary>
    Private m_Type As Integer

    Public Sub New()
        m_col = 0
        m_Direction = True
        m_Type = ListViewSortConst.LV_COMPARER_STRING
    End Sub

    Public Sub New(ByVal column As Integer)
        m_col = column
        m_Direction = True
    End Sub
    Public Sub New(ByVal column As Integer, ByVal Direction As Boolean)
        m_col = column
        m_Direction = Direction
    End Sub
    Public Property Direction() As Boolean
        Get
            Return m_Direction
        End Get
        Set(ByVal value As Boolean)
            m_Direction = value
        End Set
    End Property
    Public Property Type() As Integer
        Get
            Return m_Type
        End Get
        Set(ByVal value As Integer)
            m_Type = value
        End Set
    End Property

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer _
        Implements IComparer.Compare

        ' Both arguments must be ListViewItem, or CType throws.
        Dim itemX As ListViewItem = CType(x, ListViewItem)
        Dim itemY As ListViewItem = CType(y, ListViewItem)

        ' A folder row against a non-folder row is decided here, before any column text is read;
        ' two folder rows or two non-folder rows fall through to the column comparison.
        If (itemX.ImageKey = LvImg.CLOSEFOLDER) AndAlso (itemY.ImageKey <> LvImg.CLOSEFOLDER) Then
            If (m_Direction = ListViewSortConst.LV_COMPARER_ASC) Then
                Return -1
            Else
                Return 1
            End If
        ElseIf (itemX.ImageKey <> LvImg.CLOSEFOLDER) AndAlso (itemY.ImageKey = LvImg.CLOSEFOLDER) Then
            If (m_Direction = ListViewSortConst.LV_COMPARER_ASC) Then
                Return 1
            Else
                Return -1
            End If
        End If

        ' Identical text returns 0 in every mode, and m_col must be a valid subitem index for both
        ' rows or SubItems throws.
        If (itemX.SubItems(m_col).Text = itemY.SubItems(m_col).Text) Then Return 0

        If (m_Type = ListViewSortConst.LV_COMPARER_STRING) Then
            If (String.Compare(itemX.SubItems(m_col).Text, itemY.SubItems(m_col).Text, StringComparison.CurrentCultureIgnoreCase) = 0) Then Return 0
            If (String.Compare(itemX.SubItems(m_col).Text, itemY.SubItems(m_col).Text, StringComparison.CurrentCultureIgnoreCase) < 0) Then
                If (m_Direction = ListViewSortConst.LV_COMPARER_ASC) Then
                    Return -1
                Else
                    Return 1
                End If
            Else
                If (m_Direction = ListViewSortConst.LV_COMPARER_ASC) Then
                    Return 1
                Else
                    Return -1
                End If
            End If
        ElseIf (m_Type = ListViewSortConst.LV_COMPARER_NUMERIC) Then
            ' Text that IsNumeric rejects counts as 0, so in ascending direction "abc" against "5"
            ' compares 0 with 5 and returns -1.
            Dim itemXval As Long = 0
            If (IsNumeric(itemX.SubItems(m_col).Text)) Then
                itemXval = CType(itemX.SubItems(m_col).Text, Long)
            End If
            Dim itemYval As Long = 0
            If (IsNumeric(itemY.SubItems(m_col).Text)) Then
                itemYval = CType(itemY.SubItems(m_col).Text, Long)
            End If
            If (itemXval = itemYval) Then Return 0
            If (itemXval < itemYval) Then
                If (m_Direction = ListViewSortConst.LV_COMPARER_ASC) Then
                    Return -1
                Else
                    Return 1
                End If
            Else
                If (m_Direction = ListViewSortConst.LV_COMPARER_ASC) Then
                    Return 1
                Else
                    Return -1
                End If
            End If
        Else
            ' Any other Type value makes all non-folder pairs equal, leaving their order to the
            ' sort.
            Return 0
        End If

    End Function

End Class
