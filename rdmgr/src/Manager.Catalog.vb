' Converts the catalog between its XML file and the TreeView, and handles the tree's menus,
' selection, label editing and drag events. LoadCatalog clears the tree and rebuilds the four
' fixed roots through InitTree. It then fills them from the XML: drives, folders and files through
' MakeTreeViewFromCatalog, saved searches through one of the two query loaders, and external
' programs through AddTreeViewExtProg. AddQueryXmlTree and AddExtProgXmlTree go the other way and
' write the searches and programs back under a given XML element. Drive nodes come either from the
' catalog or from a live disk scan through MakeSnapshot; both paths place them in volume-name
' order and pick their icon with SetDriveIcon. g_bCompatible, set while loading, decides how
' searches and folders are rebuilt, and every edit handler sets g_bUpdate to mark the catalog as
' changed.
Option Explicit On
Imports System.IO
Imports System.Windows.Forms
Imports Microsoft.VisualBasic
Imports System.Management
Imports System.Xml

Imports rdmgr.XmlRDMconst

Imports Plugin

Partial Public Class Manager
    Inherits System.Windows.Forms.Form

    Implements IPluginHost

#Region "フィールド"
    ''' <summary>
    ''' LoadCatalog compares the environment element's version attribute against this exact string;
    ''' any other value, or no environment element at all, switches loading to the old-format path.
    ''' </summary>
    Private Const RDMGR_VERSION As String = "2.0"
    ''' <summary>
    ''' Name of the one query folder made when loading an old-format catalog, which keeps its
    ''' queries directly under the query root with no folder level.
    ''' </summary>
    Private Const TV_NAME_OLD_QUERYFOLDER As String = "V1.0お気に入りフォルダ"

    ''' <summary>
    ''' Set to True by LoadCatalog for old-format files; MakeTreeViewFromCatalog and the query
    ''' loading step read it to choose sorted folder insertion, recomputed folder sizes and the flat
    ''' query loader.
    ''' </summary>
    Private g_bCompatible As Boolean
    ''' <summary>
    ''' Set by the delete, rescan, broken, exclude, rename and drag-move handlers to mark the
    ''' catalog as changed.
    ''' </summary>
    Private g_bUpdate As Boolean

    ''' <summary>
    ''' Node the context-menu handlers below act on; they use it without a Nothing check, so it has
    ''' to be assigned before any of those menus can open.
    ''' </summary>
    Private g_tvNodeFocus As TreeNode
    ''' <summary>
    ''' Node highlighted as a drop target during a drag; DragEnter clears it and DragLeave restores
    ''' its colors before clearing it.
    ''' </summary>
    Private g_tvNodeHighLight As TreeNode
    ''' <summary>
    ''' Back color the highlighted node had before highlighting, put back by DragLeave.
    ''' </summary>
    Private g_colorPrevTvNodeHighLight As Color

#End Region

#Region "XmlデータからTreeView再構成"
    ''' <summary>
    ''' Writes the favourites tree as three levels under xmlElmQueryRoot: a query-folder element per
    ''' first-level node, a query element per second-level node, and a query-item element per saved
    ''' hit in that query's QueryList. Tags are assigned without type checks, so first-level Tags
    ''' must be cTreeQueryFolder and second-level Tags cTreeQuery. AddTreeViewQuery reads this exact
    ''' layout back. The function always returns True.
    ''' </summary>
    Private Function AddQueryXmlTree(ByVal tvNodeQueryRoot As TreeNode, _
                                         ByVal xmlElmQueryRoot As XmlElement) As Boolean

        With tvNodeQueryRoot
            Dim tvNodeParent As TreeNode
            Dim tvNodeChild As TreeNode
            Dim xmlAttr As XmlAttribute

            ' New elements must come from the document that owns the root element, or AppendChild
            ' would reject them.
            Dim xmlDoc As XmlDocument = xmlElmQueryRoot.OwnerDocument

            Dim treeQueryFolder As cTreeQueryFolder
            Dim xmlElement_QueryFolder As XmlElement
            Dim treeQuery As cTreeQuery
            Dim xmlElement_Query As XmlElement
            Dim treeQueryItem As cTreeQueryItem
            Dim xmlElement_QueryItem As XmlElement
            For Each tvNodeParent In .Nodes
                treeQueryFolder = tvNodeParent.Tag
                xmlElement_QueryFolder = xmlDoc.CreateElement(TAG_QUERYFOLDER)
                xmlAttr = xmlDoc.CreateAttribute(ATR_QUERYFOLDER_QUERYFOLDERNAME)
                xmlAttr.Value = treeQueryFolder.FolderName
                xmlElement_QueryFolder.Attributes.Append(xmlAttr)

                For Each tvNodeChild In tvNodeParent.Nodes
                    treeQuery = tvNodeChild.Tag
                    xmlElement_Query = xmlDoc.CreateElement(TAG_QUERY)
                    xmlAttr = xmlDoc.CreateAttribute(ATR_QUERY_QUERYTEXT)
                    xmlAttr.Value = treeQuery.QueryText
                    xmlElement_Query.Attributes.Append(xmlAttr)
                    xmlAttr = xmlDoc.CreateAttribute(ATR_QUERY_QUERYDATE)
                    xmlAttr.Value = treeQuery.QueryDate
                    xmlElement_Query.Attributes.Append(xmlAttr)

                    With treeQuery
                        For Each treeQueryItem In .QueryList
                            'クエリの検索結果(ヒットしたファイル)をXmlタグに記録
                            xmlElement_QueryItem = xmlDoc.CreateElement(TAG_QUERYITEM)
                            xmlAttr = xmlDoc.CreateAttribute(ATR_QUERYITEM_ISFOLDER)
                            ' Boolean.ToString gives "True" or "False", the same text
                            ' AddExtProgXmlTree writes for its flags.
                            xmlAttr.Value = treeQueryItem.IsFolder.ToString
                            xmlElement_QueryItem.Attributes.Append(xmlAttr)
                            xmlAttr = xmlDoc.CreateAttribute(ATR_QUERYITEM_VOLUMENAME)
                            xmlAttr.Value = treeQueryItem.VolumeName
                            xmlElement_QueryItem.Attributes.Append(xmlAttr)
                            xmlAttr = xmlDoc.CreateAttribute(ATR_QUERYITEM_VOLUMENUMBER)
                            xmlAttr.Value = treeQueryItem.VolumeNumber
                            xmlElement_QueryItem.Attributes.Append(xmlAttr)
                            xmlAttr = xmlDoc.CreateAttribute(ATR_QUERYITEM_FILENAME)
                            xmlAttr.Value = treeQueryItem.FileName
                            xmlElement_QueryItem.Attributes.Append(xmlAttr)
                            xmlAttr = xmlDoc.CreateAttribute(ATR_QUERYITEM_FILEFULLPATH)
                            xmlAttr.Value = treeQueryItem.FileFullPath
                            xmlElement_QueryItem.Attributes.Append(xmlAttr)
                            xmlAttr = xmlDoc.CreateAttribute(ATR_QUERYITEM_FILESIZE)
                            xmlAttr.Value = treeQueryItem.FileSize
                            xmlElement_QueryItem.Attributes.Append(xmlAttr)
                            xmlAttr = xmlDoc.CreateAttribute(ATR_QUERYITEM_LASTWRITETIME)
                            xmlAttr.Value = treeQueryItem.LastWriteTime
                            xmlElement_QueryItem.Attributes.Append(xmlAttr)
                            ' Each hit goes inside its query element, so a query with an empty
                            ' QueryList is saved as an empty query element.
                            xmlElement_Query.AppendChild(xmlElement_QueryItem)
                        Next
                    End With
                    xmlElement_QueryFolder.AppendChild(xmlElement_Query)
                Next
                ' A folder element is attached only after all its queries are added, so the XML
                ' keeps the tree's node order.
                xmlElmQueryRoot.AppendChild(xmlElement_QueryFolder)
            Next
        End With

        Return True

    End Function

    ''' <summary>
    ''' Writes each program in the root Tag's m_listPrograms list, not the root's child nodes, as
    ''' one element with its settings as attributes. Each element gets a words child holding one
    ''' word element per query word, and a params child holding one param element per parameter.
    ''' AddTreeViewExtProg hands each program element to cTreeExtProgram's constructor to read it
    ''' back. The function always returns True.
    ''' </summary>
    Private Function AddExtProgXmlTree(ByVal tvNodeExtProgRoot As TreeNode, _
                                         ByVal xmlElmExtProgRoot As XmlElement) As Boolean

        With tvNodeExtProgRoot
            Dim xmlDoc As XmlDocument = xmlElmExtProgRoot.OwnerDocument

            Dim treeExtProgRoot As cTreeExtProgRoot = .Tag

            Dim treeExtProgram As cTreeExtProgram
            Dim xmlElement_ExtProg As XmlElement
            Dim xmlAttr As XmlAttribute
            Dim StrBool As String

            Dim prmProgramParam As cProgramParam
            Dim xmlElement_ExtProg_Params As XmlElement
            Dim xmlElement_ExtProg_Param As XmlElement

            Dim strWord As String
            Dim xmlElement_ExtProg_Words As XmlElement
            Dim xmlElement_ExtProg_Word As XmlElement

            For Each treeExtProgram In treeExtProgRoot.m_listPrograms
                xmlElement_ExtProg = xmlDoc.CreateElement(TAG_EXTPROG)
                xmlAttr = xmlDoc.CreateAttribute(ATR_EXTPROG_NAME)
                xmlAttr.Value = treeExtProgram.Name
                xmlElement_ExtProg.Attributes.Append(xmlAttr)
                xmlAttr = xmlDoc.CreateAttribute(ATR_EXTPROG_QUERYFOLDERNAME)
                xmlAttr.Value = treeExtProgram.QueryFolderName
                xmlElement_ExtProg.Attributes.Append(xmlAttr)
                xmlAttr = xmlDoc.CreateAttribute(ATR_EXTPROG_XMLFILE)
                xmlAttr.Value = treeExtProgram.OutPutXmlFile
                xmlElement_ExtProg.Attributes.Append(xmlAttr)
                xmlAttr = xmlDoc.CreateAttribute(ATR_EXTPROG_MOUNTDRIVEONLY)
                ' Flags are stored as the literal strings "True" and "False"; the same pattern is
                ' used for IncludeExDrive and DisplayWindow below.
                If treeExtProgram.MountDriveOnly = True Then
                    StrBool = "True"
                Else
                    StrBool = "False"
                End If
                xmlAttr.Value = StrBool
                xmlElement_ExtProg.Attributes.Append(xmlAttr)
                xmlAttr = xmlDoc.CreateAttribute(ATR_EXTPROG_INCLUDEEXDRIVE)
                If treeExtProgram.IncludeExDrive = True Then
                    StrBool = "True"
                Else
                    StrBool = "False"
                End If
                xmlAttr.Value = StrBool
                xmlElement_ExtProg.Attributes.Append(xmlAttr)
                xmlAttr = xmlDoc.CreateAttribute(ATR_EXTPROG_PROGRAMKIND)
                xmlAttr.Value = treeExtProgram.ProgramKind
                xmlElement_ExtProg.Attributes.Append(xmlAttr)
                xmlAttr = xmlDoc.CreateAttribute(ATR_EXTPROG_PROGRAM)
                xmlAttr.Value = treeExtProgram.Program
                xmlElement_ExtProg.Attributes.Append(xmlAttr)
                xmlAttr = xmlDoc.CreateAttribute(ATR_EXTPROG_DISPLAYWINDOW)

                If treeExtProgram.DisplayWindow = True Then
                    StrBool = "True"
                Else
                    StrBool = "False"
                End If
                xmlAttr.Value = StrBool
                xmlElement_ExtProg.Attributes.Append(xmlAttr)

                xmlElement_ExtProg_Words = xmlDoc.CreateElement(TAG_EXTPROG_WORDS)
                ' The words container is appended before the loop, so it is written even when the
                ' program has no query words; the params container below works the same way.
                xmlElement_ExtProg.AppendChild(xmlElement_ExtProg_Words)
                For Each strWord In treeExtProgram.m_listStrQueryWord
                    xmlElement_ExtProg_Word = xmlDoc.CreateElement(TAG_EXTPROG_WORDS_WORD)
                    xmlAttr = xmlDoc.CreateAttribute(ATR_EXTPROG_WORDS_WORD_TEXT)
                    xmlAttr.Value = strWord
                    xmlElement_ExtProg_Word.Attributes.Append(xmlAttr)
                    xmlElement_ExtProg_Words.AppendChild(xmlElement_ExtProg_Word)
                Next

                xmlElement_ExtProg_Params = xmlDoc.CreateElement(TAG_EXTPROG_PARAMS)
                xmlElement_ExtProg.AppendChild(xmlElement_ExtProg_Params)
                For Each prmProgramParam In treeExtProgram.m_listParams
                    xmlElement_ExtProg_Param = xmlDoc.CreateElement(TAG_EXTPROG_PARAMS_PARAM)
                    xmlAttr = xmlDoc.CreateAttribute(ATR_EXTPROG_PARAMS_PARAM_COMMAND)
                    xmlAttr.Value = prmProgramParam.Command
                    xmlElement_ExtProg_Param.Attributes.Append(xmlAttr)
                    xmlAttr = xmlDoc.CreateAttribute(ATR_EXTPROG_PARAMS_PARAM_PARAM)
                    xmlAttr.Value = prmProgramParam.Param
                    xmlElement_ExtProg_Param.Attributes.Append(xmlAttr)
                    xmlAttr = xmlDoc.CreateAttribute(ATR_EXTPROG_PARAMS_PARAM_PARAMTYPE)
                    xmlAttr.Value = prmProgramParam.ParamType
                    xmlElement_ExtProg_Param.Attributes.Append(xmlAttr)
                    xmlAttr = xmlDoc.CreateAttribute(ATR_EXTPROG_PARAMS_PARAM_PROMPT)
                    xmlAttr.Value = prmProgramParam.Prompt
                    xmlElement_ExtProg_Param.Attributes.Append(xmlAttr)
                    xmlElement_ExtProg_Params.AppendChild(xmlElement_ExtProg_Param)
                Next
                xmlElmExtProgRoot.AppendChild(xmlElement_ExtProg)
            Next
        End With

        Return True

    End Function


    ''' <summary>
    ''' Replaces the whole tree with the catalog in strXmlFileName. InitTree has to run first
    ''' because the later steps write into Nodes(0), g_tvNodeQueryRoot and g_tvNodeExtProgRoot. The
    ''' version check has to come before the drive and query steps because it sets g_bCompatible,
    ''' which both of them read. A failing Load throws to the caller after the tree has already been
    ''' cleared.
    ''' </summary>
    Private Function LoadCatalog(ByVal strXmlFileName As String) As Boolean
        'カタログデータのTreeViewへロード
        Dim xmlDoc As New XmlDocument()
        Dim strVersion As String

        TreeView.Nodes.Clear()
        InitTree()

        ' Lets the form repaint the emptied tree before the file is read and the tree rebuilt.
        My.Application.DoEvents()

        ' With no resolver set, DTDs or external entities referenced by the file are not fetched.
        xmlDoc.XmlResolver = Nothing
        xmlDoc.Load(strXmlFileName)

        Dim xmlElmEnvironment As XmlElement
        ' Only the first environment element counts; Item(0) yields Nothing when the file has
        ' none.
        xmlElmEnvironment = xmlDoc.GetElementsByTagName(XmlRDMconst.TAG_ENVIRONMENT).Item(0)
        If xmlElmEnvironment Is Nothing Then
            g_bCompatible = True    'ver1.0
        Else
            strVersion = xmlElmEnvironment.Attributes(XmlRDMconst.ATR_ENVIRONMENT_VERSION).Value.ToString
            ' Example: version text "1.0" or "2.1" differs from "2.0", so the file is loaded in
            ' compatible mode.
            If strVersion <> RDMGR_VERSION Then
                g_bCompatible = True
            End If
        End If

        Dim xmlElmComputerRoot As XmlElement
        xmlElmComputerRoot = xmlDoc.GetElementsByTagName(XmlRDMconst.TAG_COMPUTER).Item(0)
        MakeTreeViewFromCatalog(TreeView.Nodes(0), xmlElmComputerRoot)

        Dim xmlElmQueryRoot As XmlElement
        xmlElmQueryRoot = xmlDoc.GetElementsByTagName(XmlRDMconst.TAG_QUERYROOT).Item(0)
        ' Old-format queries have no folder level, so all of them are placed in one made-up
        ' folder, which gives the rest of the code the same two-level layout it has for 2.0 files.
        If g_bCompatible = True Then
            ' バージョン1.0の場合は、以下のような簡単な工夫
            ' QueryRootの子供にQueryFolderを作成し、
            ' その子供に、Queryのリストとする
            Dim tvNodeQueryFolder As New TreeNode(TV_NAME_OLD_QUERYFOLDER, TvImg.CLOSEFOLDER, TvImg.OPENFOLDER)
            g_tvNodeQueryRoot.Nodes.Add(tvNodeQueryFolder)
            tvNodeQueryFolder.Tag = New cTreeQueryFolder(TV_NAME_OLD_QUERYFOLDER)
            ' Nodes(0) is the folder added just above, because InitTree leaves the favourites root
            ' empty.
            AddTreeViewQueryCompatible(g_tvNodeQueryRoot.Nodes(0), xmlElmQueryRoot)
        Else    ' Ver2.0以降
            AddTreeViewQuery(g_tvNodeQueryRoot, xmlElmQueryRoot)
        End If

        Dim xmlElmExtProgRoot As XmlElement
        xmlElmExtProgRoot = xmlDoc.GetElementsByTagName(XmlRDMconst.TAG_EXTPROG_ROOT).Item(0)
        ' The program section is optional; when it is absent, the program list created by InitTree
        ' stays empty.
        If Not xmlElmExtProgRoot Is Nothing Then
            Dim treeExtProgRoot As cTreeExtProgRoot = g_tvNodeExtProgRoot.Tag
            AddTreeViewExtProg(treeExtProgRoot, xmlElmExtProgRoot)
        End If

        g_tvNodeQueryRoot.Expand()
        TreeView.Nodes(0).Expand()
        TreeView.SelectedNode = TreeView.Nodes(0)

        ' Fills the list view with the computer node's drives, matching the selection made just
        ' above.
        DisplayDrives(TreeView.Nodes(0))

    End Function

    ''' <summary>
    ''' Recursively turns the children of xmlNodeParent into content under tvNodeParent. Drive
    ''' elements become drive nodes and folder elements become folder nodes, and both recurse into
    ''' their own children. File elements are added to the parent's file list and get no node of
    ''' their own, and any other element name is ignored. The function always returns True.
    ''' </summary>
    Private Function MakeTreeViewFromCatalog(ByVal tvNodeParent As TreeNode, ByVal xmlNodeParent As XmlElement) As Boolean

        Dim strNodeText As String
        Dim tvNode As TreeNode
        Dim xmlNode As XmlNode
        Dim treeDrive As cTreeDrive
        Dim strDriveLetter As String
        Dim strVolumeNumber As String
        Dim strDriveRoots() As String
        Dim strDriveRoot As String
        Dim tvNodeInsertPosition As TreeNode

        For Each xmlNode In xmlNodeParent.ChildNodes
            Select Case xmlNode.Name
                Case XmlRDMconst.TAG_DRIVE
                    treeDrive = New cTreeDrive(xmlNode)
                    'ドライブレター取得
                    strDriveRoots = System.IO.Directory.GetLogicalDrives
                    strDriveLetter = ""
                    For Each strDriveRoot In strDriveRoots
                        Try
                            ' "E:\" becomes "E:", the key form used in a Win32_LogicalDisk object
                            ' path.
                            Dim driveName As String = strDriveRoot.Substring(0, 2)
                            Dim props As New ManagementObject("Win32_LogicalDisk=""" & driveName & """")
                            strVolumeNumber = props.Properties("VolumeSerialNumber").Value
                            props.Dispose()
                            If strVolumeNumber = treeDrive.VolumeNumber Then
                                strDriveLetter = driveName
                                treeDrive.Mount = True
                                Exit For
                            End If
                        Catch ex As Exception
                        End Try
                    Next

                    ' Stays empty when no attached drive matches; the rescan handler checks for
                    ' this and refuses to scan.
                    treeDrive.DriveLetter = strDriveLetter
                    '挿入positionをsearch
                    tvNodeInsertPosition = SearchTvNodeDriveInsertPos(treeDrive, tvNodeParent)

                    If treeDrive.Mount Then
                        strNodeText = treeDrive.VolumeName & " (" & treeDrive.DriveLetter & ") - "
                        ' FreeSpace is divided by 1024^3 and shown with two decimals; for example,
                        ' 53,687,091,200 bytes shows as 50.00GB.
                        strNodeText = strNodeText & Format(treeDrive.FreeSpace / 1024 ^ 3, "#,##0.00") & "GB"
                    Else
                        ' An unmounted drive has no letter to show, so the text is just the volume
                        ' name and free space.
                        strNodeText = treeDrive.VolumeName
                        strNodeText = strNodeText & " - "
                        strNodeText = strNodeText & Format(treeDrive.FreeSpace / 1024 ^ 3, "#,##0.00") & "GB"
                    End If
                    tvNode = New TreeNode(strNodeText)
                    ' Nothing means no existing drive sorts after this one, so the new drive goes
                    ' last.
                    If tvNodeInsertPosition Is Nothing Then
                        tvNodeParent.Nodes.Add(tvNode)
                    Else
                        tvNodeParent.Nodes.Insert(tvNodeInsertPosition.Index, tvNode)
                    End If
                    ' The Tag must be set before SetDriveIcon, which reads it, and before the
                    ' recursive call, whose file case reads the parent's Tag.
                    tvNode.Tag = treeDrive
                    SetDriveIcon(tvNode)
                    MakeTreeViewFromCatalog(tvNode, xmlNode)

                Case XmlRDMconst.TAG_FOLDER
                    Dim treeFolder As New cTreeFolder(xmlNode)
                    strNodeText = treeFolder.FolderName
                    tvNode = New TreeNode(strNodeText)
                    ' In compatible mode, folders are placed in name order with
                    ' SearchTvNodeFolderInsertPos; otherwise they are appended in document order.
                    If g_bCompatible = True Then
                        Dim tvNode_SameName As TreeNode = Nothing
                        tvNode_SameName = SearchTvNodeFolderInsertPos(treeFolder, tvNodeParent)
                        If tvNode_SameName Is Nothing Then
                            tvNodeParent.Nodes.Add(tvNode)
                        Else
                            tvNodeParent.Nodes.Insert(tvNode_SameName.Index, tvNode)
                        End If
                    Else
                        tvNode = tvNodeParent.Nodes.Add(strNodeText)
                    End If
                    tvNode.Tag = treeFolder
                    MakeTreeViewFromCatalog(tvNode, xmlNode)
                    If g_bCompatible = True Then
                        ' Old-format folders get their size recomputed here, after the recursive
                        ' call, so their files and sub-folders are already loaded. Example: files
                        ' of 100 and 250 bytes plus a sub-folder totalling 650 give 1000.
                        treeFolder.FolderAmount = SumFileSizeInFolder(tvNode)
                    End If

                Case "FILE"
                    Dim treeFile As New cTreeFile(xmlNode)
                    Dim listFiles As List(Of cTreeFile)
                    ' A file's parent Tag is either a cTreeDrive or, in every other case, cast to
                    ' cTreeFolder; the file is kept in that object's ListFiles.
                    If TypeOf tvNodeParent.Tag Is cTreeDrive Then
                        listFiles = DirectCast(tvNodeParent.Tag, cTreeDrive).ListFiles
                    Else
                        listFiles = DirectCast(tvNodeParent.Tag, cTreeFolder).ListFiles
                    End If
                    listFiles.Add(treeFile)
            End Select
            ' Runs once per child element, so the form stays responsive while a large catalog
            ' loads.
            My.Application.DoEvents()
        Next

        Return True

    End Function

    ''' <summary>
    ''' Loads old-format queries as flat children of the made-up folder, one query node per child
    ''' element, with the query's text as the label. No query-item children are read in this loop.
    ''' The function returns no explicit value.
    ''' </summary>
    Private Function AddTreeViewQueryCompatible(ByVal tvNodeParent As TreeNode, _
                                         ByVal xmlNodeParent As XmlElement) As Boolean

        Dim tvNodeChild As TreeNode
        Dim treeQuery As cTreeQuery
        Dim xmlNodeQuery As XmlElement
        Dim strNodeText As String

        ' Enumerating an XmlElement walks its child nodes; each one is taken as an XmlElement.
        For Each xmlNodeQuery In xmlNodeParent
            treeQuery = New cTreeQuery(xmlNodeQuery)
            strNodeText = treeQuery.QueryText
            tvNodeChild = tvNodeParent.Nodes.Add(strNodeText)
            tvNodeChild.Tag = treeQuery
            tvNodeChild.ImageIndex = TvImg.QUERY_WORD
            tvNodeChild.SelectedImageIndex = TvImg.QUERY_WORD
        Next

    End Function

    ''' <summary>
    ''' Reads the 2.0 layout written by AddQueryXmlTree. Each child is a query folder with a name
    ''' attribute, each grandchild is a query, and each great-grandchild is a saved hit added to
    ''' that query's QueryList.
    ''' </summary>
    Private Function AddTreeViewQuery(ByVal tvNodeParent As TreeNode, _
                                         ByVal xmlNodeParent As XmlElement) As Boolean

        Dim tvNodeQueryFolder As TreeNode
        Dim tvNodeChild As TreeNode
        Dim treeQueryFolder As cTreeQueryFolder
        Dim treeQuery As cTreeQuery
        Dim xmlElement As XmlElement
        Dim xmlNodeSub As XmlElement
        Dim strFolderName As String
        Dim strNodeText As String

        For Each xmlElement In xmlNodeParent
            ' A folder element must carry the name attribute, since .Value is read directly from
            ' the lookup result.
            strFolderName = xmlElement.Attributes(XmlRDMconst.ATR_QUERYFOLDER_QUERYFOLDERNAME).Value
            treeQueryFolder = New cTreeQueryFolder(strFolderName)
            tvNodeQueryFolder = tvNodeParent.Nodes.Add(treeQueryFolder.FolderName)
            tvNodeQueryFolder.Tag = treeQueryFolder
            tvNodeQueryFolder.ImageIndex = TvImg.CLOSEFOLDER
            tvNodeQueryFolder.SelectedImageIndex = TvImg.OPENFOLDER

            For Each xmlNodeSub In xmlElement
                treeQuery = New cTreeQuery(xmlNodeSub)
                strNodeText = treeQuery.QueryText
                tvNodeChild = tvNodeQueryFolder.Nodes.Add(strNodeText)
                tvNodeChild.Tag = treeQuery
                tvNodeChild.ImageIndex = TvImg.QUERY_WORD
                tvNodeChild.SelectedImageIndex = TvImg.QUERY_WORD
                ' The saved results, as AddQueryXmlTree wrote them.
                For Each xmlNodeItem As XmlElement In xmlNodeSub
                    treeQuery.QueryList.Add(New cTreeQueryItem(xmlNodeItem))
                Next
            Next
        Next

    End Function

    ''' <summary>
    ''' Programs are added only to the root object's m_listPrograms and get no tree nodes;
    ''' AddExtProgXmlTree writes from that same list.
    ''' </summary>
    Private Function AddTreeViewExtProg(ByVal ExtProgRoot As cTreeExtProgRoot, _
                                         ByVal xmlNodeParent As XmlElement) As Boolean

        Dim treeExtProgram As cTreeExtProgram
        Dim xmlNodeProgram As XmlElement

        For Each xmlNodeProgram In xmlNodeParent
            treeExtProgram = New cTreeExtProgram(xmlNodeProgram)
            ExtProgRoot.m_listPrograms.Add(treeExtProgram)
        Next

    End Function

    ''' <summary>
    ''' Adds the four roots in the fixed order the other handlers index: 0 computer, 1 latest
    ''' search, 2 favourites, 3 external programs.
    ''' </summary>
    Private Sub InitTree()

        ' The computer root has to be at index 0, because other code reaches it as
        ' TreeView.Nodes(0).
        Dim tvNodeComputer As TreeNode = TreeView.Nodes.Add(My.Computer.Name)
        tvNodeComputer.Tag = New cTreeComputer(My.Computer.Name)
        tvNodeComputer.ImageIndex = TvImg.COMPUTER
        tvNodeComputer.SelectedImageIndex = TvImg.COMPUTER

        g_tvNodeQueryRootTemp = TreeView.Nodes.Add("最新の検索")
        ' The latest-search root carries a cTreeQueryRoot Tag, the same type as the favourites
        ' root; AfterSelect tells the two apart by comparing the node against g_tvNodeQueryRoot.
        g_tvNodeQueryRootTemp.Tag = New cTreeQueryRoot(g_tvNodeQueryRootTemp.Text)
        g_tvNodeQueryRootTemp.ImageIndex = TvImg.QUERYROOT
        g_tvNodeQueryRootTemp.SelectedImageIndex = TvImg.QUERYROOT

        g_tvNodeQueryRoot = TreeView.Nodes.Add("お気に入りの検索")
        g_tvNodeQueryRoot.Tag = New cTreeQueryRoot(g_tvNodeQueryRoot.Text)
        g_tvNodeQueryRoot.ImageIndex = TvImg.FAVORITEROOT
        g_tvNodeQueryRoot.SelectedImageIndex = TvImg.FAVORITEROOT

        g_tvNodeExtProgRoot = TreeView.Nodes.Add("外部プログラム")
        ' The program list lives in this root's Tag; LoadCatalog, AddExtProgXmlTree and
        ' AddTreeViewExtProg all go through it.
        g_tvNodeExtProgRoot.Tag = New cTreeExtProgRoot(g_tvNodeExtProgRoot.Text)
        g_tvNodeExtProgRoot.ImageIndex = TvImg.EXT_PROGRAM
        g_tvNodeExtProgRoot.SelectedImageIndex = TvImg.EXT_PROGRAM

    End Sub

    ''' <summary>
    ''' Returns the first drive whose volume name sorts after the new one, or Nothing to append.
    ''' </summary>
    Private Function SearchTvNodeDriveInsertPos(ByVal treeDrive As cTreeDrive, ByVal tvNodeParent As TreeNode) As TreeNode

        ' Every child of the parent must have a cTreeDrive Tag. The comparison is culture-aware
        ' and ignores case. Example: adding "Data" to ["Archive", "Backup", "Media"] returns
        ' "Media", so the new drive goes in at index 2. A drive with the same name as an existing
        ' one goes after it, because equal names compare as 0.
        For Each tvNodeChild As TreeNode In tvNodeParent.Nodes
            Dim treeDriveChild As cTreeDrive = DirectCast(tvNodeChild.Tag, cTreeDrive)
            If String.Compare(treeDriveChild.VolumeName, treeDrive.VolumeName, StringComparison.CurrentCultureIgnoreCase) > 0 Then
                Return tvNodeChild
            End If
        Next
        Return Nothing

    End Function

    ''' <summary>
    ''' Returns the first folder whose name sorts after the new one, or Nothing to append.
    ''' </summary>
    Private Function SearchTvNodeFolderInsertPos(ByVal treeFolder As cTreeFolder, ByVal tvNodeParent As TreeNode) As TreeNode

        ' Same ordering rule as for drives, applied to folder names: every child must have a
        ' cTreeFolder Tag, and a folder with a duplicate name goes after the existing one.
        For Each tvNodeChild As TreeNode In tvNodeParent.Nodes
            Dim treeFolderChild As cTreeFolder = DirectCast(tvNodeChild.Tag, cTreeFolder)
            If String.Compare(treeFolderChild.FolderName, treeFolder.FolderName, StringComparison.CurrentCultureIgnoreCase) > 0 Then
                Return tvNodeChild
            End If
        Next
        Return Nothing

    End Function

    ''' <summary>
    ''' Total size of the files in this folder node and in every folder under it.
    ''' </summary>
    Private Function SumFileSizeInFolder(ByVal tvNodeFolder As TreeNode) As Long

        Dim nAmount As Long = 0
        ' Counts files directly in this folder first, then adds each child's total recursively;
        ' every child node must have a cTreeFolder Tag.
        For Each treeFile As cTreeFile In DirectCast(tvNodeFolder.Tag, cTreeFolder).ListFiles
            nAmount += treeFile.FileSize
        Next
        For Each tvNodeChild As TreeNode In tvNodeFolder.Nodes
            nAmount += SumFileSizeInFolder(tvNodeChild)
        Next
        Return nAmount

    End Function

    ''' <summary>
    ''' Sets a drive node's image with the precedence AddLvItem uses: ExcludeQuery over Broken over
    ''' the drive type.
    ''' </summary>
    Private Sub SetDriveIcon(ByVal tvNodeDrive As TreeNode)

        Dim treeDrive As cTreeDrive = DirectCast(tvNodeDrive.Tag, cTreeDrive)
        Dim nImage As Integer = TvImg.HDD
        Select Case treeDrive.DriveType
            Case DriveType.CDROM
                nImage = TvImg.CD
            Case DriveType.Removable
                nImage = TvImg.FD
        End Select
        ' Later checks overwrite earlier ones. For example, a removable drive that is both broken
        ' and excluded ends up with EXCLUDE_QUERY.
        If treeDrive.Broken Then
            nImage = TvImg.HDD_BROKEN
        End If
        If treeDrive.ExcludeQuery Then
            nImage = TvImg.EXCLUDE_QUERY
        End If
        tvNodeDrive.ImageIndex = nImage
        tvNodeDrive.SelectedImageIndex = nImage

    End Sub

    ''' <summary>
    ''' Scans an attached drive into a new drive node under the computer node. Returns Nothing when
    ''' the drive can't be read.
    ''' </summary>
    Private Function MakeSnapshot(ByVal directoryInfo As DirectoryInfo, ByVal tvNodeComputer As TreeNode) As TreeNode

        ' The drive letter comes from the root path, so "E:\" gives "E:". The drive object reports
        ' a failed read through Err.
        Dim treeDrive As New cTreeDrive(directoryInfo.Root.FullName.Substring(0, 2))
        If treeDrive.Err Then
            Return Nothing
        End If

        Dim strNodeText As String = treeDrive.VolumeName & " (" & treeDrive.DriveLetter & ") - "
        strNodeText = strNodeText & Format(treeDrive.FreeSpace / 1024 ^ 3, "#,##0.00") & "GB"
        Dim tvNode As New TreeNode(strNodeText)
        tvNode.Tag = treeDrive

        ' If reading the top folder fails, the whole snapshot is dropped; the node has not been
        ' inserted yet, so the tree stays unchanged.
        Try
            MakeSnapshotFolder(directoryInfo, tvNode, treeDrive.ListFiles)
        Catch ex As Exception
            Return Nothing
        End Try

        Dim tvNodeInsertPosition As TreeNode = SearchTvNodeDriveInsertPos(treeDrive, tvNodeComputer)
        ' Inserting at Nodes.Count appends, which covers the case where no drive sorts after the
        ' new one.
        tvNodeComputer.Nodes.Insert(If(tvNodeInsertPosition Is Nothing, tvNodeComputer.Nodes.Count, tvNodeInsertPosition.Index), tvNode)
        SetDriveIcon(tvNode)

        Return tvNode

    End Function

    ''' <summary>
    ''' Adds the files of one folder to listFiles and each sub-folder as a node under tvNodeParent.
    ''' A sub-folder that can't be read is passed over; this folder's own failure is thrown.
    ''' </summary>
    Private Sub MakeSnapshotFolder(ByVal directoryInfo As DirectoryInfo, ByVal tvNodeParent As TreeNode, ByVal listFiles As List(Of cTreeFile))

        ' An exception from GetFiles or GetDirectories on this folder goes up to the caller, which
        ' decides whether to skip this folder or abandon the scan.
        For Each fileInfo As FileInfo In directoryInfo.GetFiles()
            listFiles.Add(New cTreeFile(fileInfo))
        Next

        For Each directoryInfoSub As DirectoryInfo In directoryInfo.GetDirectories()
            Dim treeFolder As New cTreeFolder(directoryInfoSub)
            Dim tvNode As New TreeNode(treeFolder.FolderName)
            tvNode.Tag = treeFolder
            Try
                ' The recursion must finish before FolderAmount is summed below, since the sum
                ' walks the nodes this call builds.
                MakeSnapshotFolder(directoryInfoSub, tvNode, treeFolder.ListFiles)
            Catch ex As Exception
                ' A sub-folder that fails to read gets no node at all, and whatever was read from
                ' it before the failure is discarded along with its node.
                Continue For
            End Try
            ' The size covers this sub-folder's whole subtree, which is complete at this point.
            treeFolder.FolderAmount = SumFileSizeInFolder(tvNode)

            Dim tvNodeInsertPosition As TreeNode = SearchTvNodeFolderInsertPos(treeFolder, tvNodeParent)
            tvNodeParent.Nodes.Insert(If(tvNodeInsertPosition Is Nothing, tvNodeParent.Nodes.Count, tvNodeInsertPosition.Index), tvNode)
            ' Called once per sub-folder, keeping the form responsive during long scans.
            My.Application.DoEvents()
        Next

    End Sub

    ''' <summary>
    ''' After confirmation, removes the focused node together with all its child nodes.
    ''' </summary>
    Private Sub TvToolStripMenuItemDel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TvToolStripMenuItemDel.Click
        If MsgBox("削除しますが、よろしいですか？", MsgBoxStyle.OkCancel + MsgBoxStyle.Question, "登録ドライブの削除") = MsgBoxResult.Cancel Then
            Exit Sub
        End If
        g_tvNodeFocus.Remove()
        g_bUpdate = True
    End Sub

    Private Sub TvToolStripMenuItemReQuery_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TvToolStripMenuItemReQuery.Click
        Dim treeDrive As cTreeDrive
        Dim tvNodeNew As TreeNode

        treeDrive = g_tvNodeFocus.Tag

        ' Only a drive matched to an attached volume at load or scan time has a letter, so
        ' unmounted drives fall through to the warning.
        If treeDrive.DriveLetter.Length > 0 Then

            Dim strDirectory As String = treeDrive.DriveLetter
            Dim directoryInfo As New DirectoryInfo(strDirectory & "\")
            ' Broken and ExcludeQuery are saved before the scan because MakeSnapshot builds a new
            ' cTreeDrive with its own flags.
            Dim bBroken As Boolean = treeDrive.Broken
            Dim bExcludeQuery As Boolean = treeDrive.ExcludeQuery

            ' The old node is removed before scanning so that the fresh node does not sit beside
            ' it in the drive list.
            g_tvNodeFocus.Remove()

            ToolStripStatusLabel1.Text = "ファイルスキャン中..."
            tvNodeNew = MakeSnapshot(directoryInfo, TreeView.Nodes(0))

            If Not tvNodeNew Is Nothing Then
                treeDrive = tvNodeNew.Tag
                ' SetDriveIcon in MakeSnapshot ran on the new drive's own flags, so the icon is
                ' set again here. ExcludeQuery is applied after Broken, so the exclude icon wins,
                ' just as it does in SetDriveIcon.
                treeDrive.Broken = bBroken
                If treeDrive.Broken Then
                    tvNodeNew.SelectedImageIndex = TvImg.HDD_BROKEN
                    tvNodeNew.ImageIndex = TvImg.HDD_BROKEN
                End If
                treeDrive.ExcludeQuery = bExcludeQuery
                If treeDrive.ExcludeQuery Then
                    tvNodeNew.SelectedImageIndex = TvImg.EXCLUDE_QUERY
                    tvNodeNew.ImageIndex = TvImg.EXCLUDE_QUERY
                End If

                TreeView.SelectedNode = tvNodeNew
            End If

            ToolStripStatusLabel1.Text = "カタログ作成完了！"

            g_bUpdate = True
        Else
            'マウントされていない場合
            MsgBox("物理ドライブが存在しないため、再検索はできません。", MsgBoxStyle.Critical, "警告")
        End If

    End Sub

    Private Sub TvToolStripMenuMarkBroken_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TvToolStripMenuMarkBroken.Click
        Dim tvNodeDrive As TreeNode = g_tvNodeFocus
        Dim treeDrive As cTreeDrive = tvNodeDrive.Tag

        ' Toggles the broken mark; clearing it sets the plain HDD image.
        If treeDrive.Broken = False Then
            tvNodeDrive.ImageIndex = TvImg.HDD_BROKEN
            tvNodeDrive.SelectedImageIndex = TvImg.HDD_BROKEN
            treeDrive.Broken = True
        Else
            tvNodeDrive.ImageIndex = TvImg.HDD
            tvNodeDrive.SelectedImageIndex = TvImg.HDD
            treeDrive.Broken = False
        End If
        g_bUpdate = True

    End Sub

    Private Sub TvToolStripMenuExcludeQuery_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TvToolStripMenuExcludeQuery.Click

        Dim tvNodeDrive As TreeNode = g_tvNodeFocus
        Dim treeDrive As cTreeDrive = tvNodeDrive.Tag

        ' Toggles exclusion from searches; clearing it sets the plain HDD image.
        If treeDrive.ExcludeQuery = False Then
            tvNodeDrive.ImageIndex = TvImg.EXCLUDE_QUERY
            tvNodeDrive.SelectedImageIndex = TvImg.EXCLUDE_QUERY
            treeDrive.ExcludeQuery = True
        Else
            tvNodeDrive.ImageIndex = TvImg.HDD
            tvNodeDrive.SelectedImageIndex = TvImg.HDD
            treeDrive.ExcludeQuery = False
        End If
        g_bUpdate = True

    End Sub

    ''' <summary>
    ''' Resets the focused node to the tree's default colors once the computer context menu closes.
    ''' </summary>
    Private Sub TvContextMenuStripComputer_Closed(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripDropDownClosedEventArgs) Handles TvContextMenuStripComputer.Closed
        ' 右クリックメニューを閉じたら、TVの選択を解除する
        g_tvNodeFocus.BackColor = TreeView.BackColor
        g_tvNodeFocus.ForeColor = TreeView.ForeColor
    End Sub

#End Region

    ''' <summary>
    ''' Clears the query's previous hits, stamps the current time, and reruns the query over the
    ''' computer node. The list view is then refreshed when the query itself or its parent folder is
    ''' the selected node. The function returns no explicit value.
    ''' </summary>
    Private Function xReQuery(ByVal tvNodeQuery As TreeNode) As Boolean
        Dim treeQuery As cTreeQuery = tvNodeQuery.Tag
        treeQuery.QueryList.Clear()

        treeQuery.QueryDate = Now
        ' 再クエリー
        QueryFiles(treeQuery.QueryText, tvNodeQuery, TreeView.Nodes(0))
        ' クエリーが選択されていたら、その場でリストビュー更新
        If tvNodeQuery Is TreeView.SelectedNode Then
            DisplayQueryFiles(tvNodeQuery)
        End If
        ' クエリーの親ノードが選択されていてもリストビュー更新
        If tvNodeQuery.Parent Is TreeView.SelectedNode Then
            DisplayQueryFiles(tvNodeQuery)
        End If
    End Function

    Private Sub TreeView_AfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeView.AfterSelect

        ' 右クリックメニューを指定した場所をクリックしたことを示すために前回のfocusをOFF
        TreeView.SelectedNode.BackColor = TreeView.BackColor
        TreeView.SelectedNode.ForeColor = TreeView.ForeColor

        ' Chooses the list-view content from the selected node's Tag type. The favourites root is
        ' shown through DisplayQuery, and the latest-search root, which has the same Tag type,
        ' through DisplayQueryFolder.
        If TypeOf TreeView.SelectedNode.Tag Is cTreeComputer Then
            DisplayDrives(TreeView.Nodes(0))
        ElseIf TypeOf TreeView.SelectedNode.Tag Is cTreeDrive Or _
               TypeOf TreeView.SelectedNode.Tag Is cTreeFolder Then
            DisplayFiles(TreeView.SelectedNode)
        ElseIf TypeOf TreeView.SelectedNode.Tag Is cTreeQueryRoot Then
            If TreeView.SelectedNode Is g_tvNodeQueryRoot Then
                DisplayQuery(TreeView.SelectedNode)
            Else
                DisplayQueryFolder(TreeView.SelectedNode)
            End If
        ElseIf TypeOf TreeView.SelectedNode.Tag Is cTreeQueryFolder Then
            DisplayQueryFolder(TreeView.SelectedNode)
        ElseIf TypeOf TreeView.SelectedNode.Tag Is cTreeQuery Then
            DisplayQueryFiles(TreeView.SelectedNode)
        ElseIf TypeOf TreeView.SelectedNode.Tag Is cTreeExtProgRoot Then
            DisplayPrograms(TreeView.SelectedNode)
        End If

    End Sub

    ''' <summary>
    ''' Only query folder names can be renamed; editing any other node is cancelled before it
    ''' starts.
    ''' </summary>
    Private Sub TreeView_BeforeLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.NodeLabelEditEventArgs) Handles TreeView.BeforeLabelEdit

        If Not TypeOf e.Node.Tag Is cTreeQueryFolder Then
            e.CancelEdit = True
            Exit Sub
        End If

    End Sub

    Private Sub TreeView_AfterLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.NodeLabelEditEventArgs) Handles TreeView.AfterLabelEdit

        ' The Tag is a cTreeQueryFolder here, because BeforeLabelEdit cancels editing on every
        ' other kind of node.
        Dim treeQueryFolder As cTreeQueryFolder = e.Node.Tag

        'TreeNodeAfterLabelEditクラスのNodeプロパティは編集が終了する前の状態のまま変更しない
        'ただし、編集前と後で同じな場合は、e.Labelはブランクになる。
        'e.Nodeプロパティは編集が終わる前の状態なのでまず変更する。
        If Not e.Label Is Nothing Then
            If e.Label.Length = 0 Then
                'ノード名文字が入っていない時、キャンセルして、ノード名文字を編集前に一度戻す。で、もう一度編集を行う
                e.CancelEdit = True
                Exit Sub
            Else
                treeQueryFolder.FolderName = e.Label
                g_bUpdate = True
            End If
        End If

        ' Refreshes the favourites list when its root is selected, so the folder shows its new
        ' name.
        If TreeView.SelectedNode IsNot Nothing Then
            If TreeView.SelectedNode Is g_tvNodeQueryRoot Then
                DisplayQuery(g_tvNodeQueryRoot)
            End If
        End If

    End Sub

    Private Sub TreeView_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles TreeView.ItemDrag
        ' ドラッグをスタートした場合自動的に呼ばれる
        Dim dropEffect As DragDropEffects
        ' DoDragDrop blocks until the drop ends and returns the effect the target chose.
        dropEffect = ListView.DoDragDrop(e.Item, DragDropEffects.Move)
        ' The source node is removed and the catalog marked changed only when the drop reports
        ' Move; Copy or None leave the tree as it was.
        If (dropEffect And DragDropEffects.Move) = DragDropEffects.Move Then
            Dim tvNodeItem As TreeNode = e.Item
            tvNodeItem.Remove()
            g_bUpdate = True
        End If
    End Sub

    Private Sub TreeView_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles TreeView.DragEnter
        ' List-view items dragged in may be copied or moved; a tree node always gets Move, the
        ' only effect ItemDrag offers.
        If e.Data.GetDataPresent(GetType(System.Windows.Forms.ListView.SelectedListViewItemCollection)) Then
            If ((e.KeyState And &H8) = &H8) AndAlso (e.AllowedEffect <> 0) Then
                ' Ctrlキーが押されている場合はコピー
                e.Effect = DragDropEffects.Copy
            ElseIf ((e.AllowedEffect And DragDropEffects.Move) = DragDropEffects.Move) Then
                ' Moveを許可されている場合はMove
                e.Effect = DragDropEffects.Move
            Else
                ' それ以外の場合は何も許可しない
                e.Effect = DragDropEffects.None
            End If
        ElseIf e.Data.GetDataPresent(GetType(TreeNode)) Then
            e.Effect = DragDropEffects.Move
        Else
            e.Effect = DragDropEffects.None
        End If
        ' Highlight tracking starts over each time a drag enters the tree.
        g_tvNodeHighLight = Nothing
    End Sub

    Private Sub TreeView_DragLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles TreeView.DragLeave
        ' ドロップしようと左クリックを押し続けているときにTreeViewインスタンス範囲外に出たときに発生
        ' DragEnterもLeaveも一対のイベントであり、セットで発生する
        If g_tvNodeHighLight IsNot Nothing Then
            ' Puts back the back color saved when the node was highlighted and resets the fore
            ' color to the tree's default.
            g_tvNodeHighLight.BackColor = g_colorPrevTvNodeHighLight
            g_tvNodeHighLight.ForeColor = TreeView.ForeColor
        End If
        g_tvNodeHighLight = Nothing
    End Sub

End Class
