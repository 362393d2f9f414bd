' Fills the form's single ListView from whichever catalogue tree node is chosen (drives, folders
' with their files, favourite query folders, queries, query hits, external programs) and writes
' the catalogue out as XML or as tab-separated text. Each Display method clears the list, records
' the layout in g_ListViewType, reloads the column headers kept in that layout's cListViewStatus
' and resets every header image, then adds one row per item through the matching AddLvItem
' overload. The drive, file and query-hit layouts finish by reapplying their saved sort through
' lvInitSort. Rows that stand for tree nodes carry a cLvItem wrapping the node in Tag, so later
' code can get from a row back to its node. SaveCatalog builds an XML document whose computer
' section MakeCatalogXmlTree fills by recursing through the tree, and the TSV menu handler walks
' the same tree with SaveTSV.
Imports System.IO
Imports System.Xml
Imports Plugin
Imports System.Text

Partial Public Class Manager
    Inherits System.Windows.Forms.Form
    Implements IPluginHost

    ''' <summary>
    ''' When True, file rows on drives whose Mount flag is set get the shell icon for their
    ''' extension instead of the generic image; icons are cached in ListNodeImageList keyed by
    ''' lower-case extension.
    ''' </summary>
    Dim g_bUseIconImage As Boolean

    ''' <summary>
    ''' Roots of the favourite-query and external-program subtrees; SaveCatalog serialises from
    ''' both, and DisplayPrograms reads its program list from the Tag of the second.
    ''' </summary>
    Dim g_tvNodeQueryRoot As TreeNode
    Dim g_tvNodeExtProgRoot As TreeNode

    ''' <summary>
    ''' Layout currently shown in the ListView; every Display method sets it to its ListViewType
    ''' value before adding rows.
    ''' </summary>
    Private g_ListViewType As Integer

    ''' <summary>
    ''' Per-layout column headers, column types and sort state. A Display method copies the headers
    ''' of its own status into the ListView, and lvInitSort reads SortColumnIndex, SortDirection and
    ''' m_listColumnType from it.
    ''' </summary>
    Dim g_ListViewStatusDrives As cListViewStatus
    Dim g_ListViewStatusQueryFolder As cListViewStatus
    Dim g_ListViewStatusQueries As cListViewStatus
    Dim g_ListViewStatusPrograms As cListViewStatus
    Dim g_ListViewStatusFoldersAndFiles As cListViewStatus
    Dim g_ListViewStatusQueryItems As cListViewStatus

    Private Function DisplayDrives(ByVal tvNodeParent As TreeNode) As Boolean

        ' Clear drops both items and columns, so the stored ColumnHeader objects can be added to
        ' the ListView again below.
        Me.ListView.Clear()

        ' The old comparer is detached so rows are not sorted with a column index and type that
        ' belong to the previous layout; lvInitSort attaches a fresh one once the rows are in.
        Me.ListView.ListViewItemSorter = Nothing

        g_ListViewType = ListViewType.Drives

        Me.ListView.View = View.Details
        Dim Header As ColumnHeader
        For Each Header In g_ListViewStatusDrives.m_listColumnHeader
            Me.ListView.Columns.Add(Header)
        Next
        Dim i As Integer
        ' Every header starts with the unsorted image; lvInitSort then marks only the sort column.
        For i = 0 To Me.ListView.Columns.Count - 1
            Me.ListView.Columns(i).ImageKey = LvImg.SORT_NONE
        Next

        Dim tvNodeChild As TreeNode

        ' Each child's Tag is cast to cTreeDrive, so a child with any other Tag makes CType throw.
        For Each tvNodeChild In tvNodeParent.Nodes
            Dim TreeDrive As cTreeDrive = CType(tvNodeChild.Tag, cTreeDrive)

            AddLvItem(TreeDrive, tvNodeChild)
        Next

        lvInitSort(g_ListViewStatusDrives)

        Me.ToolStripStatusLabel1.Text = CStr(tvNodeParent.Nodes.Count) + "個のドライブ "
        Me.ToolStripStatusLabel2.Text = ""

        Return True

    End Function

    ''' <summary>
    ''' Lists the node's subfolders first and then the files held directly by the drive or folder,
    ''' with a size total for those files only; subfolder contents are not summed.
    ''' </summary>
    Private Function DisplayFiles(ByVal tvNodeParent As TreeNode) As Boolean

        Me.ListView.Clear()

        Me.ListView.ListViewItemSorter = Nothing

        g_ListViewType = ListViewType.FoldersAndFiles

        Me.ListView.View = View.Details
        Dim Header As ColumnHeader
        For Each Header In g_ListViewStatusFoldersAndFiles.m_listColumnHeader
            Me.ListView.Columns.Add(Header)
        Next
        Dim i As Integer
        For i = 0 To Me.ListView.Columns.Count - 1
            Me.ListView.Columns(i).ImageKey = LvImg.SORT_NONE
        Next

        Dim ListFiles As List(Of cTreeFile)
        Dim TreeDrive As cTreeDrive

        Dim tvNodeChild As TreeNode

        For Each tvNodeChild In tvNodeParent.Nodes
            Dim TreeFolder As cTreeFolder = CType(tvNodeChild.Tag, cTreeFolder)

            AddLvItem(TreeFolder, tvNodeChild)
        Next

        ' The parent Tag is either a drive or a folder; anything that is not a drive takes the
        ' folder cast.
        If TypeOf tvNodeParent.Tag Is cTreeDrive Then
            ListFiles = ((CType(tvNodeParent.Tag, cTreeDrive)).ListFiles)
        Else
            ListFiles = ((CType(tvNodeParent.Tag, cTreeFolder)).ListFiles)
        End If

        ' Only the drive's Mount flag is used here, passed to every file row to decide whether its
        ' icon is looked up.
        TreeDrive = GetDriveInfo(tvNodeParent)

        Dim FileSizeTotal As Long = 0
        Dim TreeFile As cTreeFile
        For Each TreeFile In ListFiles

            AddLvItem(TreeFile, TreeDrive.Mount)

            FileSizeTotal += TreeFile.FileSize
        Next

        Dim strTotalFileSize As String = "合計 "

        ' Totals under 1073741824 bytes are shown in MB, larger ones in GB, with one decimal. For
        ' example, 5242880 bytes gives 5.0MB and 2147483648 bytes gives 2.0GB; dividing the Long
        ' yields a Double, so nothing is truncated before formatting.
        If FileSizeTotal < 1073741824 Then
            strTotalFileSize = strTotalFileSize + Format(FileSizeTotal / 1048576, "#,##0.0") + "MB"
        Else
            strTotalFileSize = strTotalFileSize + Format(FileSizeTotal / 1073741824, "#,##0.0") + "GB"
        End If

        lvInitSort(g_ListViewStatusFoldersAndFiles)

        Me.ToolStripStatusLabel1.Text = CStr(tvNodeParent.Nodes.Count) + "個のフォルダ " + CStr(ListFiles.Count) + "個のファイル " + strTotalFileSize
        Me.ToolStripStatusLabel2.Text = "0Byte"

        Return False

    End Function

    ''' <summary>
    ''' Lists the favourite query folders under the node. No sorter is attached afterwards, so the
    ''' rows keep tree order.
    ''' </summary>
    Private Function DisplayQuery(ByVal tvNodeParent As TreeNode) As Boolean
        Me.ListView.Clear()

        Me.ListView.ListViewItemSorter = Nothing

        g_ListViewType = ListViewType.QueryFolder

        Me.ListView.View = View.Details
        Dim Header As ColumnHeader
        For Each Header In g_ListViewStatusQueryFolder.m_listColumnHeader
            Me.ListView.Columns.Add(Header)
        Next
        Dim i As Integer
        For i = 0 To Me.ListView.Columns.Count - 1
            Me.ListView.Columns(i).ImageKey = LvImg.SORT_NONE
        Next

        Dim tvNodeChild As TreeNode

        For Each tvNodeChild In tvNodeParent.Nodes
            Dim QueryFolder As cTreeQueryFolder = CType(tvNodeChild.Tag, cTreeQueryFolder)

            AddLvItem(QueryFolder, tvNodeChild)
        Next

        Me.ToolStripStatusLabel1.Text = CStr(tvNodeParent.Nodes.Count) + "個のお気に入りフォルダ"
        Me.ToolStripStatusLabel2.Text = ""

        Return True

    End Function

    ''' <summary>
    ''' Lists the saved queries under a query folder. Passing -1 to AddLvItem appends each row, and
    ''' with no lvInitSort call the rows stay in tree order.
    ''' </summary>
    Private Function DisplayQueryFolder(ByVal tvNodeParent As TreeNode) As Boolean
        Me.ListView.Clear()

        Me.ListView.ListViewItemSorter = Nothing

        g_ListViewType = ListViewType.Queries

        Me.ListView.View = View.Details
        Dim Header As ColumnHeader
        For Each Header In g_ListViewStatusQueries.m_listColumnHeader
            Me.ListView.Columns.Add(Header)
        Next
        Dim i As Integer
        For i = 0 To Me.ListView.Columns.Count - 1
            Me.ListView.Columns(i).ImageKey = LvImg.SORT_NONE
        Next

        Me.ListView.ListViewItemSorter = Nothing

        Dim tvNodeChild As TreeNode

        For Each tvNodeChild In tvNodeParent.Nodes
            Dim Query As cTreeQuery = CType(tvNodeChild.Tag, cTreeQuery)

            AddLvItem(-1, Query, tvNodeChild)
        Next

        Me.ToolStripStatusLabel1.Text = CStr(tvNodeParent.Nodes.Count) + "個の検索文字列"
        Me.ToolStripStatusLabel2.Text = ""

        Return True

    End Function

    ''' <summary>
    ''' Lists the hits stored on a query node. Folders and files are counted before AddLvItem runs,
    ''' so a hit that AddLvItem drops because its drive is gone still counts in the status text.
    ''' </summary>
    Private Function DisplayQueryFiles(ByVal tvNodeQuery As TreeNode) As Boolean

        Me.ListView.Clear()

        Me.ListView.ListViewItemSorter = Nothing

        g_ListViewType = ListViewType.QueryItems

        Me.ListView.View = View.Details
        Dim Header As ColumnHeader
        For Each Header In g_ListViewStatusQueryItems.m_listColumnHeader
            Me.ListView.Columns.Add(Header)
        Next
        Dim i As Integer
        For i = 0 To Me.ListView.Columns.Count - 1
            Me.ListView.Columns(i).ImageKey = LvImg.SORT_NONE
        Next

        Dim fileCount As Integer = 0
        Dim folderCount As Integer = 0

        Dim QueryList As List(Of cTreeQueryItem) = (CType(tvNodeQuery.Tag, cTreeQuery)).QueryList
        Dim QueryItem As cTreeQueryItem
        For Each QueryItem In QueryList
            If QueryItem.IsFolder = True Then
                folderCount = folderCount + 1
            Else
                fileCount = fileCount + 1
            End If
            AddLvItem(QueryItem)
        Next

        lvInitSort(g_ListViewStatusQueryItems)

        Me.ToolStripStatusLabel1.Text = CStr(folderCount) + "個のフォルダ " + CStr(fileCount) + "個のファイル"
        Me.ToolStripStatusLabel2.Text = "0Byte"

        Return True

    End Function

    ''' <summary>
    ''' The program list comes from g_tvNodeExtProgRoot's Tag; the node passed in is not read. No
    ''' sort is applied.
    ''' </summary>
    Private Function DisplayPrograms(ByVal tvNodeParent As TreeNode) As Boolean

        Me.ListView.Clear()

        g_ListViewType = ListViewType.Programs

        Me.ListView.View = View.Details
        Dim Header As ColumnHeader
        For Each Header In g_ListViewStatusPrograms.m_listColumnHeader
            Me.ListView.Columns.Add(Header)
        Next
        Dim i As Integer
        For i = 0 To Me.ListView.Columns.Count - 1
            Me.ListView.Columns(i).ImageKey = LvImg.SORT_NONE
        Next

        Me.ListView.ListViewItemSorter = Nothing

        Dim TreeExtProgRoot As cTreeExtProgRoot = CType(g_tvNodeExtProgRoot.Tag, cTreeExtProgRoot)

        Dim TreeExtProgram As cTreeExtProgram
        For Each TreeExtProgram In TreeExtProgRoot.m_listPrograms

            AddLvItem(TreeExtProgram)

        Next

        Me.ToolStripStatusLabel1.Text = CStr(TreeExtProgRoot.m_listPrograms.Count) + "個の外部プログラム"
        Me.ToolStripStatusLabel2.Text = ""

        Return True

    End Function

    ''' <summary>
    ''' Rebuilds the comparer from the saved column index and direction and marks that header with
    ''' the ascending or descending image (any direction other than ascending shows the descending
    ''' one). SortColumnIndex must be a valid index into the columns just added, or the Columns
    ''' lookup throws.
    ''' </summary>
    Private Function lvInitSort(ByVal ListViewStatus As cListViewStatus) As Boolean

        Dim LvSort As New ListViewItemComparer(ListViewStatus.SortColumnIndex, ListViewStatus.SortDirection)

        If ListViewStatus.SortDirection = ListViewSortConst.LV_COMPARER_ASC Then
            Me.ListView.Columns(ListViewStatus.SortColumnIndex).ImageKey = LvImg.SORT_ASC
        Else
            Me.ListView.Columns(ListViewStatus.SortColumnIndex).ImageKey = LvImg.SORT_DESC
        End If

        LvSort.Direction = ListViewStatus.SortDirection
        ' The column's declared type tells the comparer how to compare that column's values.
        LvSort.Type = ListViewStatus.m_listColumnType(ListViewStatus.SortColumnIndex)

        ' Assigning a sorter makes the ListView re-sort the rows already added.
        Me.ListView.ListViewItemSorter = LvSort

        Return True
    End Function

    ''' <summary>
    ''' Shows a drive with columns for volume name, drive letter, total size, free space and volume
    ''' number; the Tag wraps the tree node.
    ''' </summary>
    Private Function AddLvItem(ByVal Drive As cTreeDrive, ByVal tvNode As TreeNode) As Boolean

        Dim strImage As String = LvImg.HDD
        ' Drive types other than Fixed, CDROM and Removable keep the HDD image.
        Select Case Drive.DriveType
            Case DriveType.Fixed
                strImage = LvImg.HDD
            Case DriveType.CDROM
                strImage = LvImg.CD
            Case DriveType.Removable
                strImage = LvImg.FD
        End Select
        ' The image checks run in a fixed order: the drive-type image, then Broken, then
        ' ExcludeQuery. An excluded drive therefore shows the exclude image even when it is also
        ' broken.
        If Drive.Broken = True Then
            strImage = LvImg.HDD_BROKEN
        End If
        If Drive.ExcludeQuery = True Then
            strImage = LvImg.EXCLUDE_QUERY
        End If

        Dim lviRecord As ListViewItem = Me.ListView.Items.Add(Drive.VolumeName, strImage)
        lviRecord.ToolTipText = Drive.VolumeName
        Dim strSubItem As String

        strSubItem = Drive.DriveLetter
        lviRecord.SubItems.Add(strSubItem)
        ' Bytes are divided by 1073741824 and shown with two decimals. For example, 500107862016
        ' bytes becomes 465.76 GB.
        strSubItem = Format(Drive.DiskSpace / 1073741824, "#,##0.00") + " GB"
        lviRecord.SubItems.Add(strSubItem)
        strSubItem = Format(Drive.FreeSpace / 1073741824, "#,##0.00") + " GB"
        lviRecord.SubItems.Add(strSubItem)
        lviRecord.SubItems.Add(Drive.VolumeNumber)
        lviRecord.Tag = New cLvItem(tvNode)

        Return True

    End Function

    ''' <summary>
    ''' Shows a subfolder with its FolderAmount, using thousands separators, and its last write
    ''' time; the Tag wraps its tree node so the row leads back to the folder.
    ''' </summary>
    Private Function AddLvItem(ByVal TreeFolder As cTreeFolder, ByVal tvNode As TreeNode) As Boolean

        Dim strImage As String = LvImg.CLOSEFOLDER
        Dim lviRecord As ListViewItem = Me.ListView.Items.Add(TreeFolder.FolderName, strImage)
        lviRecord.ToolTipText = TreeFolder.FolderName
        Dim strSubItem As String

        strSubItem = Format(TreeFolder.FolderAmount, "#,##0")
        lviRecord.SubItems.Add(strSubItem)
        strSubItem = TreeFolder.LastWriteTime.ToString
        lviRecord.SubItems.Add(strSubItem)
        lviRecord.Tag = New cLvItem(tvNode)

        Return True

    End Function

    ''' <summary>
    ''' Shows a file with its size and last write time. No Tag is set, so a file row cannot lead
    ''' back to a tree node.
    ''' </summary>
    Private Function AddLvItem(ByVal File As cTreeFile, ByVal bMount As Boolean) As Boolean

        Dim strImage As String = LvImg.ETC
        Dim strKey As String

        If bMount = True AndAlso Me.g_bUseIconImage = True Then
            ' The icon key is the lower-case extension, so "Report.PDF" and "memo.pdf" share the
            ' ".pdf" entry and its icon is extracted only once.
            strKey = Path.GetExtension(File.FileName).ToLower()
            If Me.ListNodeImageList.Images.ContainsKey(strKey) = False Then
                ' If extraction throws, the row keeps the generic image and nothing is cached, so
                ' the next file with that extension tries again.
                Try
                    Dim icFace As Icon = Icon.ExtractAssociatedIcon(File.FileFullName)
                    Me.ListNodeImageList.Images.Add(strKey, icFace)
                    strImage = strKey
                Catch ex As Exception
                End Try
            Else
                strImage = strKey
            End If
        End If

        Dim lviRecord As ListViewItem = Me.ListView.Items.Add(File.FileName, strImage)
        lviRecord.ToolTipText = File.FileName
        Dim strSubItem As String

        strSubItem = Format(File.FileSize, "#,##0")
        lviRecord.SubItems.Add(strSubItem)
        strSubItem = File.LastWriteTime.ToString
        lviRecord.SubItems.Add(strSubItem)

        Return True

    End Function

    ''' <summary>
    ''' The count column is the number of child nodes (queries) under the tree node, read live
    ''' rather than stored. No Tag is set.
    ''' </summary>
    Private Function AddLvItem(ByVal QueryFolder As cTreeQueryFolder, ByVal tvNode As TreeNode) As Boolean

        Dim strImage As String = LvImg.CLOSEFOLDER
        Dim lviRecord As ListViewItem = Me.ListView.Items.Add(QueryFolder.FolderName, strImage)
        lviRecord.ToolTipText = QueryFolder.FolderName
        Dim strSubItem As String

        strSubItem = CStr(tvNode.Nodes.Count)
        lviRecord.SubItems.Add(strSubItem)
        Return True

    End Function

    ''' <summary>
    ''' Shows an external program with its name, its query scope and the program file name; the Tag
    ''' holds the cTreeExtProgram itself rather than a cLvItem.
    ''' </summary>
    Private Function AddLvItem(ByVal Program As cTreeExtProgram) As Boolean

        Dim lviRecord As ListViewItem = Me.ListView.Items.Add(Program.Name)
        ' ProgramKind 0 gets the DOS image; every other value gets the Windows image.
        If Program.ProgramKind = 0 Then
            lviRecord.ImageKey = LvImg.PROG_DOS
        Else
            lviRecord.ImageKey = LvImg.PROG_WIN
        End If

        Dim strQueryFolderName As String = ""
        ' When the folder name is this literal marker, the column shows the program's query words
        ' joined by commas, for example "abc" and "def" give "abc,def"; otherwise it shows the
        ' folder name.
        If Program.QueryFolderName = "(検索フォルダの一部)" Then
            Dim i As Integer
            For i = 0 To Program.m_listStrQueryWord.Count - 1
                If i <> 0 Then
                    strQueryFolderName = strQueryFolderName & ","
                End If
                strQueryFolderName = strQueryFolderName & Program.m_listStrQueryWord(i)
            Next
        Else
            strQueryFolderName = Program.QueryFolderName
        End If

        lviRecord.SubItems.Add(strQueryFolderName)


        ' Keeps only the part after the last backslash, so "C:\Tools\x.exe" shows "x.exe". With no
        ' backslash, LastIndexOf gives -1 and the whole string is kept.
        Dim nLastBackSlashIndex As Integer = Program.Program.LastIndexOf("\")
        Dim strProgramName As String = Program.Program.Substring(nLastBackSlashIndex + 1)
        lviRecord.SubItems.Add(strProgramName)

        lviRecord.Tag = Program
        lviRecord.ToolTipText = Program.Name

        Return True

    End Function

    ''' <summary>
    ''' A non-negative nIndex inserts the row at that position; a negative one appends it. The
    ''' columns are the query text, its hit count and its query date.
    ''' </summary>
    Private Function AddLvItem(ByVal nIndex As Integer, ByVal Query As cTreeQuery, ByVal tvNode As TreeNode) As Boolean

        Dim lviRecord As ListViewItem
        If nIndex >= 0 Then
            lviRecord = Me.ListView.Items.Insert(nIndex, Query.QueryText, LvImg.QUERY_WORD)
        Else
            lviRecord = Me.ListView.Items.Add(Query.QueryText, LvImg.QUERY_WORD)
        End If

        lviRecord.ToolTipText = Query.QueryText
        Dim strSubItem As String

        strSubItem = CStr(Query.QueryList.Count)
        lviRecord.SubItems.Add(strSubItem)
        strSubItem = Query.QueryDate.ToString
        lviRecord.SubItems.Add(strSubItem)

        lviRecord.Tag = New cLvItem(tvNode)

        Return True

    End Function

    Private Function AddLvItem(ByVal QueryItem As cTreeQueryItem) As Boolean

        Dim TreeNodeDrive As TreeNode
        Dim TreeDrive As cTreeDrive
        ' The drive is found by the item's VolumeNumber under the first tree root. A hit on a drive
        ' that is no longer in the catalogue is left out.
        TreeNodeDrive = GetDriveInfo(Me.TreeView.Nodes(0), QueryItem.VolumeNumber)
        If TreeNodeDrive Is Nothing Then Return False
        TreeDrive = CType(TreeNodeDrive.Tag, cTreeDrive)

        ' Folder hits always get the closed-folder image; only file hits go through the icon
        ' lookup below.
        Dim strImage As String = LvImg.ETC

        If QueryItem.IsFolder = True Then
            strImage = LvImg.CLOSEFOLDER
        End If

        If QueryItem.IsFolder = False AndAlso TreeDrive.Mount = True AndAlso Me.g_bUseIconImage = True Then
            Dim strKey As String = Path.GetExtension(QueryItem.FileName).ToLower()
            If Me.ListNodeImageList.Images.ContainsKey(strKey) = False Then
                Try
                    Dim icFace As Icon = Icon.ExtractAssociatedIcon(QueryItem.FileFullName)
                    Me.ListNodeImageList.Images.Add(strKey, icFace)
                    strImage = strKey
                Catch ex As Exception
                End Try
            Else
                strImage = strKey
            End If
        End If

        Dim lviRecord As ListViewItem = Me.ListView.Items.Add(QueryItem.FileName, strImage)
        lviRecord.ToolTipText = QueryItem.FileName
        Dim strSubItem As String

        strSubItem = QueryItem.VolumeName
        lviRecord.SubItems.Add(strSubItem)
        ' The drive letter comes from the drive currently in the catalogue, not from the hit, so
        ' it follows a changed letter.
        strSubItem = TreeDrive.DriveLetter
        lviRecord.SubItems.Add(strSubItem)
        strSubItem = QueryItem.FileFullPath
        lviRecord.SubItems.Add(strSubItem)

        strSubItem = Format(QueryItem.FileSize, "#,##0")
        lviRecord.SubItems.Add(strSubItem)
        strSubItem = QueryItem.LastWriteTime.ToString
        lviRecord.SubItems.Add(strSubItem)

        ' The row gets a Tag only when the hit is linked to a tree node; otherwise it has none.
        If Not QueryItem.LinkTvNode Is Nothing Then
            lviRecord.Tag = New cLvItem(QueryItem.LinkTvNode)
        End If

        Return True

    End Function

    ''' <summary>
    ''' Writes a DOC root holding four sections in fixed order: environment with the program
    ''' version, computer (the drive tree under the first tree root), favourite queries and external
    ''' programs. A save failure shows a message and returns False; errors raised while building the
    ''' tree are not caught here.
    ''' </summary>
    Private Function SaveCatalog(ByVal strFileName As String) As Boolean

        Dim xmlDoc As New XmlDocument
        Dim xmlDeclaration As XmlDeclaration = xmlDoc.CreateXmlDeclaration("1.0", "UTF-8", Nothing)
        xmlDoc.AppendChild(xmlDeclaration)

        Dim xmlNodeDoc As XmlElement = xmlDoc.CreateElement("DOC")
        xmlDoc.AppendChild(xmlNodeDoc)

        Dim xmlNodeEnvironment As XmlElement = xmlDoc.CreateElement(XmlRDMconst.TAG_ENVIRONMENT)
        Dim xmlAttrEnvironment As XmlAttribute = xmlDoc.CreateAttribute(XmlRDMconst.ATR_ENVIRONMENT_VERSION)
        xmlAttrEnvironment.Value = Manager.RDMGR_VERSION
        xmlNodeEnvironment.Attributes.Append(xmlAttrEnvironment)
        xmlDoc.DocumentElement.AppendChild(xmlNodeEnvironment)

        Dim xmlNodeComputer As XmlElement = xmlDoc.CreateElement(XmlRDMconst.TAG_COMPUTER)
        xmlDoc.DocumentElement.AppendChild(xmlNodeComputer)

        Dim xmlNodeQueryRoot As XmlElement = xmlDoc.CreateElement(XmlRDMconst.TAG_QUERYROOT)
        xmlDoc.DocumentElement.AppendChild(xmlNodeQueryRoot)

        Dim xmlNodeExtProgRoot As XmlElement = xmlDoc.CreateElement(XmlRDMconst.TAG_EXTPROG_ROOT)
        xmlDoc.DocumentElement.AppendChild(xmlNodeExtProgRoot)

        MakeCatalogXmlTree(Me.TreeView.Nodes(0), xmlNodeComputer)

        AddQueryXmlTree(g_tvNodeQueryRoot, xmlNodeQueryRoot)

        AddExtProgXmlTree(g_tvNodeExtProgRoot, xmlNodeExtProgRoot)

        Try
            xmlDoc.Save(strFileName)
        Catch ex As Exception
            MsgBox("保存に失敗しました。", MsgBoxStyle.Critical, "データ保存")
            Return False
        End Try

        ' Once the file is written, the in-memory nodes are dropped.
        xmlDoc.RemoveAll()

        Return True

    End Function

    ''' <summary>
    ''' Depth-first: for each child it writes a drive or folder element with its attributes,
    ''' recurses into that child's subfolders, and then appends that child's file elements. Inside
    ''' any element, subfolder elements therefore come before file elements.
    ''' </summary>
    Private Function MakeCatalogXmlTree(ByVal tvNodeParent As TreeNode, ByVal xmlNodeParent As XmlNode) As Boolean

        Dim xmlDoc As XmlDocument = xmlNodeParent.OwnerDocument

        Dim xmlAttr As XmlAttribute

        Dim tvNodeChild As TreeNode
        For Each tvNodeChild In tvNodeParent.Nodes

            Dim xmlNodeCurrent As XmlElement
            If TypeOf tvNodeChild.Tag Is cTreeDrive Then

                Dim TreeDrive As cTreeDrive = CType(tvNodeChild.Tag, cTreeDrive)

                xmlNodeCurrent = xmlDoc.CreateElement(XmlRDMconst.TAG_DRIVE)

                xmlAttr = xmlDoc.CreateAttribute(XmlRDMconst.ATR_DRIVE_VOLUMENAME)
                xmlAttr.Value = TreeDrive.VolumeName
                xmlNodeCurrent.Attributes.Append(xmlAttr)
                xmlAttr = xmlDoc.CreateAttribute(XmlRDMconst.ATR_DRIVE_VOLUMENUMBER)
                xmlAttr.Value = TreeDrive.VolumeNumber
                xmlNodeCurrent.Attributes.Append(xmlAttr)
                xmlAttr = xmlDoc.CreateAttribute(XmlRDMconst.ATR_DRIVE_DRIVETYPE)
                ' Numbers and dates go through CStr, which uses the current culture, so the saved
                ' text follows the machine's regional settings.
                xmlAttr.Value = CStr(TreeDrive.DriveType)
                xmlNodeCurrent.Attributes.Append(xmlAttr)
                xmlAttr = xmlDoc.CreateAttribute(XmlRDMconst.ATR_DRIVE_DISKSPACE)
                xmlAttr.Value = CStr(TreeDrive.DiskSpace)
                xmlNodeCurrent.Attributes.Append(xmlAttr)
                xmlAttr = xmlDoc.CreateAttribute(XmlRDMconst.ATR_DRIVE_FREESPACE)
                xmlAttr.Value = CStr(TreeDrive.FreeSpace)
                xmlNodeCurrent.Attributes.Append(xmlAttr)
                xmlAttr = xmlDoc.CreateAttribute(XmlRDMconst.ATR_DRIVE_STATUS)
                xmlAttr.Value = CStr(TreeDrive.Status)
                xmlNodeCurrent.Attributes.Append(xmlAttr)
                xmlAttr = xmlDoc.CreateAttribute(XmlRDMconst.ATR_DRIVE_DRIVELETTER)
                xmlAttr.Value = TreeDrive.DriveLetter
                xmlNodeCurrent.Attributes.Append(xmlAttr)
            Else
                Dim TreeFolder As cTreeFolder = CType(tvNodeChild.Tag, cTreeFolder)

                xmlNodeCurrent = xmlDoc.CreateElement(XmlRDMconst.TAG_FOLDER)

                xmlAttr = xmlDoc.CreateAttribute(XmlRDMconst.ATR_FOLDER_FOLDERFULLNAME)
                xmlAttr.Value = TreeFolder.FolderFullName
                xmlNodeCurrent.Attributes.Append(xmlAttr)
                xmlAttr = xmlDoc.CreateAttribute(XmlRDMconst.ATR_FOLDER_FOLDERNAME)
                xmlAttr.Value = TreeFolder.FolderName
                xmlNodeCurrent.Attributes.Append(xmlAttr)
                xmlAttr = xmlDoc.CreateAttribute(XmlRDMconst.ATR_FOLDER_AMOUNT)
                xmlAttr.Value = CStr(TreeFolder.FolderAmount)
                xmlNodeCurrent.Attributes.Append(xmlAttr)
                xmlAttr = xmlDoc.CreateAttribute(XmlRDMconst.ATR_FOLDER_LASTWRITETIME)
                xmlAttr.Value = CStr(TreeFolder.LastWriteTime)
                xmlNodeCurrent.Attributes.Append(xmlAttr)
            End If

            xmlNodeParent.AppendChild(xmlNodeCurrent)

            MakeCatalogXmlTree(tvNodeChild, xmlNodeCurrent)

            Dim ListFiles As List(Of cTreeFile)
            If TypeOf tvNodeChild.Tag Is cTreeDrive Then
                ListFiles = ((CType(tvNodeChild.Tag, cTreeDrive)).ListFiles)
            Else
                ListFiles = ((CType(tvNodeChild.Tag, cTreeFolder)).ListFiles)
            End If

            Dim TreeFile As cTreeFile
            For Each TreeFile In ListFiles
                Dim xmlNodeFile As XmlElement = xmlDoc.CreateElement(XmlRDMconst.TAG_FILE)

                xmlAttr = xmlDoc.CreateAttribute(XmlRDMconst.ATR_FILE_FILEFULLPATH)
                xmlAttr.Value = TreeFile.FileFullPath
                xmlNodeFile.Attributes.Append(xmlAttr)
                xmlAttr = xmlDoc.CreateAttribute(XmlRDMconst.ATR_FILE_FILENAME)
                xmlAttr.Value = TreeFile.FileName
                xmlNodeFile.Attributes.Append(xmlAttr)
                xmlAttr = xmlDoc.CreateAttribute(XmlRDMconst.ATR_FILE_SIZE)
                xmlAttr.Value = CStr(TreeFile.FileSize)
                xmlNodeFile.Attributes.Append(xmlAttr)
                xmlAttr = xmlDoc.CreateAttribute(XmlRDMconst.ATR_FILE_LASTWRITETIME)
                xmlAttr.Value = CStr(TreeFile.LastWriteTime)
                xmlNodeFile.Attributes.Append(xmlAttr)

                xmlNodeCurrent.AppendChild(xmlNodeFile)
            Next

        Next

        Return True

    End Function

    Private Sub ToolStripMenuItemSaveTSV_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripMenuItemSaveTSV.Click
        Dim SaveFileDlg As New SaveFileDialog

        ' The suggested name is "rmdmgr" followed by today's date as yyyyMMdd and ".txt".
        SaveFileDlg.FileName = "rmdmgr" + Format(Today, "yyyyMMdd") + ".txt"
        SaveFileDlg.Filter = "タブ区切りテキスト(*.txt)|*.txt"
        SaveFileDlg.RestoreDirectory = False
        SaveFileDlg.AddExtension = True

        ' A cancelled dialog only updates the status text; no file is created.
        If SaveFileDlg.ShowDialog() <> DialogResult.OK Then

            Me.ToolStripStatusLabel1.Text = "保存を取消しました"
            Exit Sub
        End If

        ' Append is False, so an existing file is overwritten, and the text is encoded as
        ' Shift_JIS.
        Dim TextFile As New StreamWriter(SaveFileDlg.FileName, False, Encoding.GetEncoding("shift_jis"))

        ' The walk starts with an empty volume name; each drive node below the first root sets its
        ' own name before its subtree is written.
        SaveTSV(Me.TreeView.Nodes(0), TextFile, "")

        TextFile.Close()


    End Sub

    ''' <summary>
    ''' Writes one tab-separated line per file: volume name, path with the drive prefix removed,
    ''' file name and size. Files under a node's subfolders are written before that node's own
    ''' files, because the recursion comes first.
    ''' </summary>
    Private Function SaveTSV(ByVal tvNodeParent As TreeNode, ByVal textFile As StreamWriter, ByVal strVolumeName As String) As Boolean

        Dim ListFiles As List(Of cTreeFile)

        Dim fileSize As Long
        Dim strFileFullPath As String
        Dim strFileName As String


        Dim tvNodeChild As TreeNode
        For Each tvNodeChild In tvNodeParent.Nodes

            If TypeOf tvNodeChild.Tag Is cTreeDrive Then

                Dim TreeDrive As cTreeDrive = CType(tvNodeChild.Tag, cTreeDrive)

                ' strVolumeName is passed ByVal, so the name set here reaches this drive's subtree
                ' and the later siblings in this loop, but never the caller.
                strVolumeName = TreeDrive.VolumeName

            End If

            SaveTSV(tvNodeChild, textFile, strVolumeName)

            If TypeOf tvNodeChild.Tag Is cTreeDrive Then
                ListFiles = ((CType(tvNodeChild.Tag, cTreeDrive)).ListFiles)
            Else
                ListFiles = ((CType(tvNodeChild.Tag, cTreeFolder)).ListFiles)
            End If

            Dim TreeFile As cTreeFile
            For Each TreeFile In ListFiles

                Dim temp As String = ""
                strFileFullPath = TreeFile.FileFullPath

                ' Strips a leading "X:" prefix so the line does not depend on the drive letter.
                ' For example, "D:\music\a.mp3" becomes "\music\a.mp3", and a path of just "D:"
                ' becomes empty.
                If strFileFullPath.Length >= 2 AndAlso strFileFullPath.Substring(1, 1) = ":" Then
                    If strFileFullPath.Length >= 3 Then
                        strFileFullPath = strFileFullPath.Substring(2)
                    Else
                        strFileFullPath = ""
                    End If
                End If
                strFileName = TreeFile.FileName
                fileSize = TreeFile.FileSize

                temp = temp & strVolumeName & vbTab

                temp = temp & strFileFullPath & vbTab
                temp = temp & strFileName & vbTab
                ' The Long size is concatenated as plain digits, with no thousands separators.
                temp = temp & fileSize

                textFile.WriteLine(temp)

            Next

        Next

        Return True

    End Function


End Class
