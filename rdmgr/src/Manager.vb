' Main window of a drive catalogue manager, and the host for its plugins. On load it builds one
' column set per list type and opens the catalogue file if it exists, or else starts a fresh tree
' that shows the drives. It then loads plugins and builds the add-drive menu. On close it saves
' the catalogue only when g_bUpdate is set. Plugins reach the tree view, list view, image lists
' and current list type through the host properties, and their messages go to the status bar.
' WndProc flags device arrival or removal, and the Idle handler later rebuilds the drive menu from
' that flag.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Text
Imports Plugin


Partial Public Class Manager
    Inherits System.Windows.Forms.Form
    Implements IPluginHost

    ''' <summary>
    ''' Set by WndProc when a device is added or removed, and cleared by Application_Idle after the
    ''' drive menu is rebuilt, so the rebuild runs at idle time rather than inside message handling.
    ''' </summary>
    Dim g_bDeviceChange As Boolean

    Friend WithEvents ListNodeImageList As System.Windows.Forms.ImageList
    Friend WithEvents AddDriveToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TvContextMenuStripComputer As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents TvToolStripMenuItemDel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LvContextMenuStrip As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents TvToolStripMenuItemReQuery As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LvToolStripMenuItemStartExplorer As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LvToolStripMenuItemNameCopy As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TvToolStripMenuMarkBroken As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TvToolStripMenuExcludeQuery As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItemSaveTSV As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TvContextMenuStripQuery As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ToolStripMenuAddToFavorites As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TvContextMenuStripQueryRoot As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ToolStripMenuMakeNewFolder As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuUpdateQuery As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuDeleteQuery As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents TvContextMenuStripQueryFolder As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ToolStripMenuDeleteQueryFolder As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuQueryFolderQueryAll As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripContainer1 As System.Windows.Forms.ToolStripContainer
    Friend WithEvents Splitter1 As System.Windows.Forms.Splitter
    Friend WithEvents cbIncludeBrokenDrive As System.Windows.Forms.CheckBox
    Friend WithEvents BottomToolStripPanel As System.Windows.Forms.ToolStripPanel
    Friend WithEvents TopToolStripPanel As System.Windows.Forms.ToolStripPanel
    Friend WithEvents RightToolStripPanel As System.Windows.Forms.ToolStripPanel
    Friend WithEvents LeftToolStripPanel As System.Windows.Forms.ToolStripPanel
    Friend WithEvents ContentPanel As System.Windows.Forms.ToolStripContentPanel
    Friend WithEvents btnRunPlugin As System.Windows.Forms.Button
    Friend WithEvents btnQuery As System.Windows.Forms.Button
    Friend WithEvents cbQueryWord As System.Windows.Forms.ComboBox
    Friend WithEvents StatusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel2 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents SplitContainer As System.Windows.Forms.SplitContainer
    Friend WithEvents TreeView As System.Windows.Forms.TreeView
    Friend WithEvents ListView As System.Windows.Forms.ListView
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents TvContextMenuStripExtProg As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ToolStripMenuExtProgAdd As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cbxPlugins As System.Windows.Forms.ComboBox
    Friend WithEvents LvContextMenuStripExtProg As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ToolStripMenuExtProgEdit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuExtProgDel As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuExtProgExec As System.Windows.Forms.ToolStripMenuItem

    ''' <summary>
    ''' Plugins get this form itself as their main window.
    ''' </summary>
    ReadOnly Property MainForm() As System.Windows.Forms.Form Implements Plugin.IPluginHost.MainForm
        Get
            Return Me
        End Get
    End Property

    ReadOnly Property parentTreeView() As System.Windows.Forms.TreeView Implements Plugin.IPluginHost.parentTreeView
        Get
            Return Me.TreeView
        End Get
    End Property

    ReadOnly Property parentTreeViewImage() As System.Windows.Forms.ImageList Implements Plugin.IPluginHost.parentTreeViewImage
        Get
            Return Me.TreeNodeImageList
        End Get
    End Property

    ReadOnly Property parentListView() As System.Windows.Forms.ListView Implements Plugin.IPluginHost.parentListView
        Get
            Return Me.ListView
        End Get
    End Property

    ReadOnly Property parentListViewImage() As System.Windows.Forms.ImageList Implements Plugin.IPluginHost.parentListViewImage
        Get
            Return Me.ListNodeImageList
        End Get
    End Property

    ReadOnly Property parentListViewType() As Integer Implements Plugin.IPluginHost.parentListViewType
        Get
            ' Hands plugins the current value of g_ListViewType, which is held and changed
            ' elsewhere in this class.
            Return g_ListViewType
        End Get
    End Property


    ' Public Methods available here for other, your classes
    Public Sub ShowMessage(ByVal plugin As Plugin.IPlugin, ByVal msg As String) Implements Plugin.IPluginHost.ShowMessage
        ' The plugin argument is not used, so a message from any plugin simply replaces the first
        ' status label's text.
        ToolStripStatusLabel1.Text = msg
    End Sub

    Public ReadOnly Property TvNodeQueryRoot() As TreeNode
        Get
            Return g_tvNodeQueryRoot
        End Get
    End Property

    ''' <summary>
    ''' The catalogue file: rdmgr\rdmgr.xml under the user's application data folder.
    ''' </summary>
    Friend Shared ReadOnly Property CatalogFileName() As String
        Get
            ' Path.Combine only builds the path and does not create the rdmgr folder;
            ' Manager_FormClosing creates it just before saving.
            Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "rdmgr", "rdmgr.xml")
        End Get
    End Property

    Private Sub Manager_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' One column set per list type, in the order the AddLvItem overloads fill the columns.
        g_ListViewStatusDrives = MakeListViewStatus(New String() {"ボリューム名", "ドライブ", "容量", "空き容量", "シリアル番号"}, -1)
        ' The second argument is the index of the one numeric, right-aligned column, and -1 means
        ' none. The files list uses index 1 of three headers, and the query-items list uses index
        ' 4 of six headers.
        g_ListViewStatusFoldersAndFiles = MakeListViewStatus(New String() {"名前", "サイズ", "更新日時"}, 1)
        g_ListViewStatusQueryFolder = MakeListViewStatus(New String() {"フォルダ名", "検索文字列の数"}, -1)
        g_ListViewStatusQueries = MakeListViewStatus(New String() {"検索文字列", "件数", "検索日時"}, -1)
        g_ListViewStatusQueryItems = MakeListViewStatus(New String() {"名前", "ボリューム名", "ドライブ", "パス", "サイズ", "更新日時"}, 4)
        g_ListViewStatusPrograms = MakeListViewStatus(New String() {"名前", "検索フォルダ", "プログラム"}, -1)

        ' The icon setting is read once at load, so a later change to it takes effect only on the
        ' next start.
        g_bUseIconImage = My.Settings.DisplayAssociateICON

        ' With no catalogue file, TreeView.Nodes(0) is indexed right after InitTree, so InitTree
        ' must leave at least one root node or this branch throws.
        If File.Exists(CatalogFileName) Then
            LoadCatalog(CatalogFileName)
        Else
            InitTree()
            TreeView.SelectedNode = TreeView.Nodes(0)
            DisplayDrives(TreeView.Nodes(0))
        End If

        ' Runs after the tree is filled, so the tree is already populated by the time each plugin
        ' is given its Host.
        LoadPlugins()

        Build_AddDrivesMenu()
        AddHandler Application.Idle, AddressOf Application_Idle

    End Sub

    Private Sub Manager_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' Nothing is written unless something set g_bUpdate. CreateDirectory does nothing if the
        ' folder already exists, and any error from SaveCatalog is not caught here.
        If g_bUpdate Then
            Directory.CreateDirectory(Path.GetDirectoryName(CatalogFileName))
            SaveCatalog(CatalogFileName)
        End If

    End Sub

    ''' <summary>
    ''' Builds a column set: one header per name, all compared as text but nNumericColumn (-1 for
    ''' none), which is right-aligned and compared as a number.
    ''' </summary>
    Private Function MakeListViewStatus(ByVal strHeaders() As String, ByVal nNumericColumn As Integer) As cListViewStatus

        ' m_listColumnHeader and m_listColumnType are filled together, so index i in both lists
        ' describes the same column. For example, headers {"A","B","C"} with nNumericColumn 1 give
        ' types STRING, NUMERIC, STRING, each column 120 pixels wide. An index outside the range,
        ' such as -1, leaves every column compared as a string.
        Dim ListViewStatus As New cListViewStatus
        For i As Integer = 0 To strHeaders.Length - 1
            Dim Header As New ColumnHeader
            Header.Text = strHeaders(i)
            Header.Width = 120
            If i = nNumericColumn Then
                Header.TextAlign = HorizontalAlignment.Right
                ListViewStatus.m_listColumnType.Add(ListViewSortConst.LV_COMPARER_NUMERIC)
            Else
                ListViewStatus.m_listColumnType.Add(ListViewSortConst.LV_COMPARER_STRING)
            End If
            ListViewStatus.m_listColumnHeader.Add(Header)
        Next
        Return ListViewStatus

    End Function

    ''' <summary>
    ''' Creates each public class with a parameterless constructor that implements IPlugin from the
    ''' DLLs in the plugins folder beside rdmgr.exe, hands it this window as its host and lists it.
    ''' </summary>
    Private Sub LoadPlugins()

        Dim listPlugins As New List(Of IPlugin)
        ' The plugins folder is looked up next to the assembly that contains Manager, not in the
        ' current directory.
        Dim strPluginFolder As String = Path.Combine(Path.GetDirectoryName(GetType(Manager).Assembly.Location), "plugins")

        If Directory.Exists(strPluginFolder) Then
            ' There is no exception handling in this loop: a DLL that fails to load, or whose
            ' exported types cannot be read, ends the loop and the exception leaves LoadPlugins.
            For Each strDll As String In Directory.GetFiles(strPluginFolder, "*.dll")
                For Each typePlugin As Type In System.Reflection.Assembly.LoadFrom(strDll).GetExportedTypes()
                    ' GetExportedTypes returns only public types. A candidate must also be a
                    ' concrete class that implements IPlugin and has a parameterless constructor,
                    ' because Activator.CreateInstance below calls that constructor.
                    If typePlugin.IsClass AndAlso Not typePlugin.IsAbstract AndAlso GetType(IPlugin).IsAssignableFrom(typePlugin) _
                        AndAlso typePlugin.GetConstructor(Type.EmptyTypes) IsNot Nothing Then
                        Dim plugin As IPlugin = CType(Activator.CreateInstance(typePlugin), IPlugin)
                        plugin.Host = Me
                        listPlugins.Add(plugin)
                        ' Plugin names go into cbxPlugins in the same order the plugins go into
                        ' listPlugins, so combo index i matches plugins(i).
                        cbxPlugins.Items.Add(plugin.Name)
                    End If
                Next
            Next
        End If
        ' The first plugin is preselected only when there is one, since SelectedIndex 0 on an
        ' empty combo would throw.
        If cbxPlugins.Items.Count > 0 Then cbxPlugins.SelectedIndex = 0

        ' The plugins field is replaced with all plugins found, in discovery order, and is empty
        ' when the folder is missing or holds no plugin.
        plugins = listPlugins.ToArray()

    End Sub

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        Select Case m.Msg
            ' &H219 is the Win32 WM_DEVICECHANGE message, and the two WParam values are device
            ' arrival (&H8000) and device removal complete (&H8004); any other device event leaves
            ' the flag alone.
            Case &H219
                If m.WParam.ToInt32 = &H8000 Then
                    g_bDeviceChange = True ' デバイス追加で復帰
                ElseIf m.WParam.ToInt32 = &H8004 Then
                    g_bDeviceChange = True ' デバイス取り外しで復帰
                End If
        End Select
        ' The base WndProc is always called, so every message, including device messages, still
        ' gets its normal handling.
        MyBase.WndProc(m)
    End Sub


    ''' <summary>
    ''' Scans the mask bits from bit 0 (A) up to bit 25 (Z) and returns the letter of the lowest set
    ''' bit plus a colon. For example, &amp;H14 (binary 10100) has bits 0 and 1 clear and bit 2 set,
    ''' giving "C:". A mask of 0 gives ":" alone.
    ''' </summary>
    Private Function FirstDriveFromMask(ByVal unitmask As Integer) As String

        Dim i As Integer
        Dim Temp As String

        Temp = ""
        For i = 0 To 25
            ' Under Option Strict Off, the Integer result of And counts as True whenever it is
            ' non-zero.
            If (unitmask And 1) Then
                Temp = Chr(i + Asc("A"))
                Exit For
            End If
            unitmask = unitmask >> 1
        Next
        FirstDriveFromMask = Temp & ":"

    End Function


    ''' <summary>
    ''' Declare Auto lets the runtime pick the ANSI or Unicode entry point of each kernel32
    ''' function.
    ''' </summary>
    Private Declare Auto Function GetDriveType Lib "kernel32" (ByVal nDrive As String) As Integer
    Private Declare Auto Function GetVolumeInformation Lib "kernel32" (ByVal lpRootPathName As String, _
        ByVal lpVolumeNameBuffer As StringBuilder, ByVal nVolumeNameSize As Integer, _
        ByRef lpVolumeSerialNumber As Integer, ByRef lpMaximumComponentLength As Integer, _
        ByRef lpFileSystemFlags As Integer, ByVal lpFileSystemNameBuffer As StringBuilder, _
        ByVal nFileSystemNameSize As Integer) As Boolean

    ''' <summary>
    ''' Check Drive Box Target
    ''' </summary>
    ''' <param name="drive">Drive Letter eq: "C:"</param>
    ''' <returns>True if Removable</returns>
    ''' <remarks>run FD Boot to GetVolumeInfo</remarks>
    Private Function IsRemovableDrive(ByVal drive As String) As Boolean

        ' The System.IO.DriveType values match the Win32 drive-type codes returned by
        ' GetDriveType, which is what makes this cast valid.
        Dim type As DriveType = CType(GetDriveType(drive), DriveType)
        If type <> DriveType.Removable Then
            Return False
        End If ' end    If type <> DriveType.Removable Then

        ' Disk exists unless call to GetVolumeInformation fails
        Dim VolumeName As StringBuilder = New StringBuilder(256)
        ' Each buffer's own capacity is passed as its size, so the API never writes past the 256
        ' characters it was given.
        Dim TheFileSystemName As StringBuilder = New StringBuilder(256)
        Dim VolumeSerialNumber, MaximumComponentLength, FileSystemFlags As Integer

        If Not (GetVolumeInformation(drive, VolumeName, VolumeName.Capacity, VolumeSerialNumber, MaximumComponentLength, FileSystemFlags, TheFileSystemName, TheFileSystemName.Capacity)) Then
            Return False

        End If ' end    If Not (GetVolumeInformation(drive, VolumeName, VolumeName.Capacity, VolumeSerialNumber, MaximumComponentLength, FileSystemFlags, TheFileSystemName, TheFileSystemName.Capacity)) Then
        ' A serial number of 0 counts as no usable medium, the same as a failed
        ' GetVolumeInformation call.
        If VolumeSerialNumber = 0 Then Return False

        Return True

    End Function  ' end    Private Function IsRemovableDrive(ByVal drive As String) As Boolean


    ''' <summary>
    ''' Rebuilds the add-drive menu with one item per attached drive. A removable drive is listed
    ''' only with a medium in it; a drive that can't be read is passed over.
    ''' </summary>
    Private Sub Build_AddDrivesMenu()

        ' The old items are cleared first so that each rebuild reflects the drives present now,
        ' with no duplicates.
        Me.AddDriveToolStripMenuItem.DropDownItems.Clear()

        For Each strDriveRoot As String In System.IO.Directory.GetLogicalDrives
            Try
                ' A root such as "C:\" is cut to "C:", which is the form both kernel32 calls and
                ' the menu tag use.
                Dim driveName As String = strDriveRoot.Substring(0, 2)
                ' Only removable drives are probed for a medium; fixed, network and other drive
                ' types are listed without a check.
                If CType(GetDriveType(driveName), DriveType) = DriveType.Removable AndAlso Not IsRemovableDrive(driveName) Then
                    Continue For
                End If
                ' The tag carries the drive name to AddDriveMenuItem_Click, which adds the
                ' backslash to form the root path.
                Dim tsDrive As New ToolStripMenuItem(driveName, Nothing, AddressOf AddDriveMenuItem_Click)
                tsDrive.Tag = driveName
                Me.AddDriveToolStripMenuItem.DropDownItems.Add(tsDrive)
            Catch ex As Exception
            End Try
        Next

    End Sub

    Private Sub AddDriveMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        Dim tsDrive As ToolStripMenuItem = DirectCast(sender, ToolStripMenuItem)

        ToolStripStatusLabel1.Text = "ファイルスキャン中..."
        ' The snapshot of the drive root is attached under the tree's first node. If MakeSnapshot
        ' returns Nothing, the selection stays as it was, but the completion message and g_bUpdate
        ' below are still set.
        Dim tvNodeNew As TreeNode = MakeSnapshot(New DirectoryInfo(CStr(tsDrive.Tag) & "\"), TreeView.Nodes(0))
        If Not tvNodeNew Is Nothing Then
            TreeView.SelectedNode = tvNodeNew
        End If
        ToolStripStatusLabel1.Text = "カタログ作成完了！"

        ' Marks the catalogue as changed so Manager_FormClosing writes it out on exit.
        g_bUpdate = True

    End Sub

    Private Sub Application_Idle(sender As Object, e As System.EventArgs)
        ' デバイス変更時にドライブ追加メニューを再構築
        If g_bDeviceChange Then
            Build_AddDrivesMenu()
            g_bDeviceChange = False
        End If

    End Sub

End Class
