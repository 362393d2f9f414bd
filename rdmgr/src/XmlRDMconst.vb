' Defines the element and attribute names of an XML store describing computers, drives, folders,
' files, saved queries and external program entries. It also holds constants for image-list slots,
' drive status, list view kinds and sorting, and the data classes for each kind of node. The
' drive, folder and file classes each have two constructors: one reads attributes named by
' XmlRDMconst from an XML element, and the other fills the same fields from a live source (a drive
' letter through WMI and DriveInfo, a DirectoryInfo or a FileInfo). Drive and folder objects start
' with an empty ListFiles and queries with an empty QueryList, which other code fills. An external
' program entry builds its word list and cProgramParam list from its own WORDS and PARAMS
' children. Required attributes are read without a presence check; only the drive Status and
' folder FolderAmount attributes fall back to defaults when missing.
Imports System.IO
Imports System.Xml

''' <summary>
''' Shared name strings for every XML element and attribute, so reading and writing code can refer
''' to one spelling. The same attribute text is reused on different elements: "LastWriteTime"
''' appears on both FOLDER and FILE, and "VolumeName" on both DRIVE and QUERYITEM. This is harmless
''' because each attribute is looked up on its own element.
''' </summary>
Public Class XmlRDMconst
    '------------------------------------------------------------------------------------
    Public Shared TAG_ENVIRONMENT As String = "ENVIRONMENT"
    Public Shared ATR_ENVIRONMENT_VERSION As String = "Version"

    ' Const Class
    Public Shared TAG_COMPUTER As String = "COMPUTER"

    ' Const Class
    Public Shared TAG_DRIVE As String = "DRIVE"
    ''' <summary>
    ''' DRIVE attributes read by cTreeDrive's XML constructor. VolumeName, VolumeNumber, DriveType,
    ''' DiskSpace, FreeSpace and DriveLetter must all be present. DriveType, DiskSpace and FreeSpace
    ''' must also hold numeric text, because the constructor converts them with CInt and CLng.
    ''' </summary>
    Public Shared ATR_DRIVE_VOLUMENAME As String = "VolumeName"
    Public Shared ATR_DRIVE_VOLUMENUMBER As String = "VolumeNumber"
    Public Shared ATR_DRIVE_DRIVETYPE As String = "DriveType"
    Public Shared ATR_DRIVE_DISKSPACE As String = "DiskSpace"
    Public Shared ATR_DRIVE_FREESPACE As String = "FreeSpace"
    ''' <summary>
    ''' Status is the one optional DRIVE attribute. When it is absent, the drive loads as
    ''' DriveStatus.Normal. When present, it holds one of the DriveStatus numbers.
    ''' </summary>
    Public Shared ATR_DRIVE_STATUS As String = "Status"      ' 11.02.25
    Public Shared ATR_DRIVE_DRIVELETTER As String = "DriveLetter"

    ' Const Class
    Public Shared TAG_FOLDER As String = "FOLDER"
    ''' <summary>
    ''' FOLDER attributes. FolderAmount may be omitted and then reads as 0. LastWriteTime is
    ''' converted with CDate, so its text must parse under the current culture's date rules.
    ''' </summary>
    Public Shared ATR_FOLDER_FOLDERFULLNAME As String = "FolderFullName"
    Public Shared ATR_FOLDER_FOLDERNAME As String = "FolderName"
    Public Shared ATR_FOLDER_AMOUNT As String = "FolderAmount"
    Public Shared ATR_FOLDER_LASTWRITETIME As String = "LastWriteTime"

    ' Const Class
    Public Shared TAG_FILE As String = "FILE"
    ''' <summary>
    ''' FILE attributes. FileFullPath holds only the containing directory, as cTreeFile stores it.
    ''' The full path is rebuilt by joining it with FileName.
    ''' </summary>
    Public Shared ATR_FILE_FILEFULLPATH As String = "FileFullPath"
    Public Shared ATR_FILE_FILENAME As String = "FileName"
    Public Shared ATR_FILE_SIZE As String = "FileSize"
    Public Shared ATR_FILE_LASTWRITETIME As String = "LastWriteTime"

    ' Const Class
    Public Shared TAG_QUERYROOT As String = "QUERYROOT"

    ' Const Class
    Public Shared TAG_QUERYFOLDER As String = "QUERYFOLDER"
    ''' <summary>
    ''' Name attribute of a QUERYFOLDER element.
    ''' </summary>
    Public Shared ATR_QUERYFOLDER_QUERYFOLDERNAME As String = "QueryFolderName"

    ' Const Class
    Public Shared TAG_QUERY As String = "QUERY"
    ''' <summary>
    ''' QUERY attributes. Both are required by cTreeQuery's XML constructor, and QueryDate is
    ''' converted with CDate.
    ''' </summary>
    Public Shared ATR_QUERY_QUERYTEXT As String = "QueryText"
    Public Shared ATR_QUERY_QUERYDATE As String = "QueryDate"

    ' Const Class
    Public Shared TAG_QUERYITEM As String = "QUERYITEM"
    ''' <summary>
    ''' Attribute names for QUERYITEM elements, one per item property including whether the item is
    ''' a folder.
    ''' </summary>
    Public Shared ATR_QUERYITEM_ISFOLDER As String = "IsFolder"
    Public Shared ATR_QUERYITEM_VOLUMENAME As String = "VolumeName"
    Public Shared ATR_QUERYITEM_VOLUMENUMBER As String = "VolumeNumber"
    Public Shared ATR_QUERYITEM_FILENAME As String = "FileName"
    Public Shared ATR_QUERYITEM_FILEFULLPATH As String = "FileFullPath"
    Public Shared ATR_QUERYITEM_FILESIZE As String = "FileSize"
    Public Shared ATR_QUERYITEM_LASTWRITETIME As String = "LastWriteTime"

    ' Const Class
    Public Shared TAG_EXTPROG_ROOT As String = "EXTPROGROOT"
    ''' <summary>
    ''' EXTPROG attributes, all required by cTreeExtProgram's XML constructor. MountDriveOnly,
    ''' IncludeExDrive and DisplayWindow are compared with the exact text "True", so any other text,
    ''' including "true", reads as False.
    ''' </summary>
    Public Shared TAG_EXTPROG As String = "EXTPROG"
    Public Shared ATR_EXTPROG_NAME As String = "Name"
    Public Shared ATR_EXTPROG_QUERYFOLDERNAME As String = "QueryFolderName"
    Public Shared ATR_EXTPROG_XMLFILE As String = "XmlFile"
    Public Shared ATR_EXTPROG_MOUNTDRIVEONLY As String = "MountDriveOnly"
    Public Shared ATR_EXTPROG_INCLUDEEXDRIVE As String = "IncludeExDrive"
    Public Shared ATR_EXTPROG_PROGRAMKIND As String = "ProgramKind"
    Public Shared ATR_EXTPROG_PROGRAM As String = "Program"
    Public Shared ATR_EXTPROG_DISPLAYWINDOW As String = "DisplayWindow"

    ''' <summary>
    ''' WORDS child of an EXTPROG, holding WORD children. Each WORD's Text attribute becomes one
    ''' entry of the program's query word list.
    ''' </summary>
    Public Shared TAG_EXTPROG_WORDS As String = "WORDS"
    Public Shared TAG_EXTPROG_WORDS_WORD As String = "WORD"
    Public Shared ATR_EXTPROG_WORDS_WORD_TEXT As String = "Text"

    ''' <summary>
    ''' PARAMS child of an EXTPROG, holding PARAM children. Each PARAM carries the four attributes
    ''' read by cProgramParam.
    ''' </summary>
    Public Shared TAG_EXTPROG_PARAMS As String = "PARAMS"
    Public Shared TAG_EXTPROG_PARAMS_PARAM As String = "PARAM"
    Public Shared ATR_EXTPROG_PARAMS_PARAM_COMMAND As String = "Command"
    Public Shared ATR_EXTPROG_PARAMS_PARAM_PARAM As String = "Param"
    Public Shared ATR_EXTPROG_PARAMS_PARAM_PARAMTYPE As String = "ParamType"
    Public Shared ATR_EXTPROG_PARAMS_PARAM_PROMPT As String = "Prompt"
    '------------------------------------------------------------------------------------
End Class

    '------------------------------------------------------------------------------------
    ' TreeView image index
    '------------------------------------------------------------------------------------
    Public Class TvImg
        ''' <summary>
        ''' Positions within a TreeView's image list. Each number must equal the index of the
        ''' matching image in the list, so adding or reordering images means renumbering here.
        ''' </summary>
        Public Shared CLOSEFOLDER As Integer = 0
        Public Shared OPENFOLDER As Integer = 1
        Public Shared COMPUTER As Integer = 2
        Public Shared QUERYROOT As Integer = 3
        Public Shared HDD As Integer = 4
        Public Shared FD As Integer = 5
        Public Shared CD As Integer = 6
        Public Shared FAVORITEROOT As Integer = 7
        Public Shared HDD_BROKEN As Integer = 8
        Public Shared EXCLUDE_QUERY As Integer = 9
        Public Shared QUERY_WORD As Integer = 10
        Public Shared EXT_PROGRAM As Integer = 11
    End Class

    '------------------------------------------------------------------------------------
    ' ListView image key
    '------------------------------------------------------------------------------------
    Public Class LvImg
        ''' <summary>
        ''' Keys into a ListView's image list. Each string must match the key under which the image
        ''' was added, or the item shows no image.
        ''' </summary>
        Public Shared CLOSEFOLDER As String = "CloseFolder"
        Public Shared OPENFOLDER As String = "OpenFolder"
        Public Shared ETC As String = "ETC"
        Public Shared HDD As String = "HDD"
        Public Shared FD As String = "FD"
        Public Shared CD As String = "CD"
        Public Shared HDD_BROKEN As String = "HDDBroken"
        Public Shared EXCLUDE_QUERY As String = "ExcludeQuery"
        Public Shared QUERY_WORD As String = "QueryWord"
        Public Shared SORT_ASC As String = "SortASC"
        Public Shared SORT_DESC As String = "SortDESC"
        Public Shared SORT_NONE As String = "SortNONE"
        Public Shared PROG_WIN As String = "ProgWIN"
        Public Shared PROG_DOS As String = "ProgDOS"
    End Class

    '------------------------------------------------------------------------------------
    ' Drive status
    '------------------------------------------------------------------------------------
    Public Class DriveStatus
        ''' <summary>
        ''' Values held in cTreeDrive's status field and stored in the DRIVE Status attribute. The
        ''' status is a single number, so a drive is Normal, Broken or ExcludeQuery, never two at
        ''' once.
        ''' </summary>
        Public Shared Normal As Integer = 0
        Public Shared Broken As Integer = 1
        Public Shared ExcludeQuery As Integer = 2
    End Class

    '------------------------------------------------------------------------------------
    ' ListView type
    '------------------------------------------------------------------------------------
    Friend Class ListViewType
        ''' <summary>
        ''' Distinct numbers naming which kind of content a list view is showing.
        ''' </summary>
        Public Shared Drives As Integer = 0
        Public Shared FoldersAndFiles As Integer = 1
        Public Shared QueryFolder As Integer = 2
        Public Shared Queries As Integer = 3
        Public Shared QueryItems As Integer = 4
        Public Shared Programs As Integer = 5
    End Class

    '------------------------------------------------------------------------------------
    ' ListView sort
    '------------------------------------------------------------------------------------
    Friend Class ListViewSortConst
        ''' <summary>
        ''' Sort direction as a Boolean, True for ascending and False for descending, plus the two
        ''' comparison kinds, string and numeric.
        ''' </summary>
        Public Shared LV_COMPARER_ASC As Boolean = True
        Public Shared LV_COMPARER_DESC As Boolean = False
        Public Shared LV_COMPARER_STRING As Integer = 0
        Public Shared LV_COMPARER_NUMERIC As Integer = 1
    End Class

    '------------------------------------------------------------------------------------
    ' ListView status
    '------------------------------------------------------------------------------------
    Friend Class cListViewStatus
        ''' <summary>
        ''' Sort state kept for one list view.
        ''' </summary>
        Private m_bSortDirection As Boolean
        Private m_nSortColumnIndex As Integer
        Private m_nCompareType As Integer

        ''' <summary>
        ''' Lists for column headers and per-column types, both created empty by the constructor and
        ''' filled by outside code.
        ''' </summary>
        Public m_listColumnHeader As List(Of ColumnHeader)
        Public m_listColumnType As List(Of Integer)

        '------------------------------------------------
        ' Initial
        '------------------------------------------------
        Public Sub New()
            ' A new status starts with empty column lists, sorting ascending on column 0 with
            ' string comparison.
            m_listColumnHeader = New List(Of ColumnHeader)
            m_listColumnType = New List(Of Integer)
            m_bSortDirection = ListViewSortConst.LV_COMPARER_ASC
            m_nSortColumnIndex = 0
            m_nCompareType = ListViewSortConst.LV_COMPARER_STRING
        End Sub

        '------------------------------------------------
        ' Property
        '------------------------------------------------
        Public Property SortDirection() As Boolean
            Get
                Return (m_bSortDirection)
            End Get
            Set(ByVal value As Boolean)
                m_bSortDirection = value
            End Set
        End Property

        Public Property SortColumnIndex() As Integer
            Get
                Return (m_nSortColumnIndex)
            End Get
            Set(ByVal value As Integer)
                m_nSortColumnIndex = value
            End Set
        End Property
    End Class

    '------------------------------------------------------------------------------------
    ' XmlÆư¤Î¥Ç¡¼¥¿ Í½Ì󡦥᥿ϼ
    ' ¥³¥ó¥Ô¥å¡¼¥¿Ïʲ¼¤Îϼ¤Ç°ÜÃ֤Ǥ­¤ë¤¬¡²·Ç¼¼Þ¥Ï¼¤Ë°Å¹æ²½¥Ñ¥¹ZíÆþ
    '------------------------------------------------------------------------------------
    Public Class cTreeComputer
        ''' <summary>
        ''' Holds only the computer's display name.
        ''' </summary>
        Private m_strComputerName As String

        '------------------------------------------------
        ' Initial
        '------------------------------------------------
        Public Sub New(ByVal ComputerName As String)
            m_strComputerName = ComputerName
        End Sub

        '------------------------------------------------
        ' Property
        '------------------------------------------------
        Public Property ComputerName() As String
            Get
                Return (m_strComputerName)
            End Get
            Set(ByVal value As String)
                m_strComputerName = value
            End Set
        End Property
    End Class

    '------------------------------------------------------------------------------------
    ' XmlÆư¤Î¥Ç¡¼¥¿ ¥É¥é¥¤¥Ö
    '------------------------------------------------------------------------------------
    Public Class cTreeDrive

        ''' <summary>
        ''' True only when the object was built from a live drive letter. Drives loaded from XML
        ''' start as not mounted until code sets Mount.
        ''' </summary>
        Private m_bMount As Boolean
        ''' <summary>
        ''' One of the DriveStatus numbers. The Broken and ExcludeQuery properties are Boolean views
        ''' of this same field.
        ''' </summary>
        Private m_nDriveStatus As Integer
        Private m_strVolumeName As String
        Private m_strVolumeNumber As String
        ''' <summary>
        ''' System.IO.DriveType stored as its integer value.
        ''' </summary>
        Private m_nDriveType As Integer
        Private m_nDiskSpace As Long
        Private m_nFreeSpace As Long
        Private m_strDriveLetter As String
        ''' <summary>
        ''' Set only when the drive-letter constructor rejects its argument.
        ''' </summary>
        Private m_bError As Boolean

        ''' <summary>
        ''' Starts empty in both constructors. Neither constructor adds entries.
        ''' </summary>
        Public ListFiles As List(Of cTreeFile)

        '------------------------------------------------
        ' acquire cTreeDrive
        '------------------------------------------------
        Public Sub New(ByVal xmlNode As XmlNode)

            ' Builds a drive from a DRIVE node. ListFiles starts empty and Mount starts False,
            ' because this data describes a stored drive rather than one being read now.
            m_bError = False
            ListFiles = New List(Of cTreeFile)
            m_bMount = False

            ' The attribute indexer returns Nothing for a missing name, so reading .Value on it
            ' throws. Every attribute read this way is therefore mandatory.
            m_strVolumeName = xmlNode.Attributes(XmlRDMconst.ATR_DRIVE_VOLUMENAME).Value.ToString
            m_strVolumeNumber = xmlNode.Attributes(XmlRDMconst.ATR_DRIVE_VOLUMENUMBER).Value.ToString
            ' Holds the System.IO.DriveType value as an integer, the same number the other
            ' constructor takes from DriveInfo, so GetDriveTypeName maps either source.
            m_nDriveType = CInt(xmlNode.Attributes(XmlRDMconst.ATR_DRIVE_DRIVETYPE).Value.ToString)
            ' CLng on the attribute text. A value such as "500107862016" fits in a Long, while
            ' non-numeric text raises InvalidCastException.
            m_nDiskSpace = CLng(xmlNode.Attributes(XmlRDMconst.ATR_DRIVE_DISKSPACE).Value.ToString)
            m_nFreeSpace = CLng(xmlNode.Attributes(XmlRDMconst.ATR_DRIVE_FREESPACE).Value.ToString)
            m_strDriveLetter = xmlNode.Attributes(XmlRDMconst.ATR_DRIVE_DRIVELETTER).Value.ToString

            ' GetNamedItem is used here because Status may be absent. Nothing means no status was
            ' written, and the drive is treated as Normal.
            Dim attrStatus As XmlNode = xmlNode.Attributes.GetNamedItem(XmlRDMconst.ATR_DRIVE_STATUS)
            If attrStatus Is Nothing Then
                m_nDriveStatus = DriveStatus.Normal
            Else
                ' Text such as "1" becomes DriveStatus.Broken and "2" becomes ExcludeQuery.
                m_nDriveStatus = CInt(xmlNode.Attributes(XmlRDMconst.ATR_DRIVE_STATUS).Value.ToString)
            End If

        End Sub

        '------------------------------------------------
        ' acquire OriginalDrive
        '------------------------------------------------
        Public Sub New(ByVal strDriveLetter As String)

            ' Builds a drive from a live drive letter, using WMI for the label, serial number and
            ' sizes, and DriveInfo for the type.
            Dim di As DriveInfo
            Dim mo As Management.ManagementObject  'WMI ¥×¥í¥Ñ¥Æ¥£
            Dim strVolumeName As String

            m_bError = False
            ListFiles = New List(Of cTreeFile)

            ' Expects exactly two characters, such as "C:". Input like "C:\" (length 3) sets Err
            ' and returns at once, leaving the volume fields empty, the sizes at 0 and Mount
            ' False. Callers must check Err before using the object.
            If strDriveLetter.Length <> 2 Then
                m_bError = True
                Exit Sub
            End If


            ' Binds to the WMI Win32_LogicalDisk instance keyed by the quoted letter, such as
            ' Win32_LogicalDisk="C:".
            mo = New Management.ManagementObject("Win32_LogicalDisk=""" & strDriveLetter & """")
            ' The label may come back as Nothing or empty, which the next steps replace with a
            ' type name.
            strVolumeName = CType(mo.Properties("VolumeName").Value, String)

            ' DriveInfo is given only the first character, for example "C" from "C:".
            di = New DriveInfo(strDriveLetter.Substring(0, 1))
            m_nDriveType = CInt(di.DriveType)

            ' In the drive without VolumeName, DriveTypeName is used as a VolumeName.
            If strVolumeName Is Nothing OrElse strVolumeName.Length = 0 Then
                ' A volume with no label gets its drive type's display name as the volume name.
                strVolumeName = GetDriveTypeName(CInt(di.DriveType))
            End If
            m_strVolumeName = strVolumeName
            m_strVolumeNumber = CStr(mo.Properties("VolumeSerialNumber").Value)
            ' Size and FreeSpace are in bytes. A drive with no media reports no value, and CLng of
            ' Nothing yields 0, so both sizes become 0 instead of failing.
            m_nDiskSpace = CLng(mo.Properties("Size").Value)
            m_nFreeSpace = CLng(mo.Properties("FreeSpace").Value)
            ' Disposed only after every WMI property above has been read. Moving this earlier
            ' would break those reads.
            mo.Dispose()
            m_strDriveLetter = strDriveLetter
            ' Mount is set True only on this successful path, and the status starts Normal.
            m_bMount = True
            m_nDriveStatus = DriveStatus.Normal

        End Sub

        '------------------------------------------------
        ' Property
        '------------------------------------------------
        Public Property Mount() As Boolean
            Get
                Return (m_bMount)
            End Get
            Set(ByVal value As Boolean)
                m_bMount = value
            End Set
        End Property

        ''' <summary>
        ''' The raw status number as written to the XML Status attribute.
        ''' </summary>
        Public Property Status() As Integer
            Get
                Return (m_nDriveStatus)
            End Get
            Set(ByVal value As Integer)
                m_nDriveStatus = value
            End Set
        End Property

        Public Property Broken() As Boolean
            Get
                ' True only when the status equals DriveStatus.Broken.
                If m_nDriveStatus = DriveStatus.Broken Then
                    Return True
                End If
                Return False
            End Get
            Set(ByVal value As Boolean)
                ' Setting False writes Normal whatever the previous status was. For example,
                ' status 2 (ExcludeQuery) followed by Broken = False becomes 0.
                If value Then
                    m_nDriveStatus = DriveStatus.Broken
                Else
                    m_nDriveStatus = DriveStatus.Normal
                End If
            End Set
        End Property

        Public Property ExcludeQuery() As Boolean
            Get
                If m_nDriveStatus = DriveStatus.ExcludeQuery Then
                    Return True
                End If
                Return False
            End Get
            Set(ByVal value As Boolean)
                ' Setting False writes Normal even when the drive was Broken. For example, status
                ' 1 followed by ExcludeQuery = False becomes 0.
                If value Then
                    m_nDriveStatus = DriveStatus.ExcludeQuery
                Else
                    m_nDriveStatus = DriveStatus.Normal
                End If
            End Set
        End Property

        Public Property VolumeName() As String
            Get
                Return (m_strVolumeName)
            End Get
            Set(ByVal value As String)
                m_strVolumeName = value
            End Set
        End Property
        ''' <summary>
        ''' Serial number text, taken from the XML attribute or from WMI VolumeSerialNumber.
        ''' </summary>
        Public ReadOnly Property VolumeNumber() As String
            Get
                Return (m_strVolumeNumber)
            End Get
        End Property
        Public ReadOnly Property DiskSpace() As Long
            Get
                Return (m_nDiskSpace)
            End Get
        End Property
        Public ReadOnly Property FreeSpace() As Long
            Get
                Return (m_nFreeSpace)
            End Get
        End Property
        Public Property DriveLetter() As String
            Get
                Return (m_strDriveLetter)
            End Get
            Set(ByVal value As String)
                m_strDriveLetter = value
            End Set
        End Property
        Public ReadOnly Property DriveType() As Integer
            Get
                Return (m_nDriveType)
            End Get
        End Property
        ''' <summary>
        ''' True only when the drive-letter constructor rejected a letter that was not two
        ''' characters long.
        ''' </summary>
        Public ReadOnly Property Err() As Boolean
            Get
                Return (m_bError)
            End Get
        End Property
        Public ReadOnly Property DriveTypeName() As String
            Get
                ' Maps the stored type number through GetDriveTypeName, so XML-loaded and live
                ' drives get the same display text.
                Return (GetDriveTypeName(m_nDriveType))
            End Get
        End Property

        '------------------------------------------------
        ' Private
        '------------------------------------------------
        Private Function GetDriveTypeName(ByVal nDriveType As Integer) As String

            ' Turns a DriveType number into a display name. Removable (2), Fixed (3), Network (4),
            ' CDRom (5) and Ram (6) each have their own label. Unknown (0), NoRootDirectory (1)
            ' and any other number fall to Case Else. For example, a DRIVE element with DriveType
            ' "3" shows the fixed-disk label.
            Dim strDriveTypeName As String

            Select Case nDriveType
                Case System.IO.DriveType.CDRom
                    strDriveTypeName = "CD-ROM"             ' CD-ROM
                Case System.IO.DriveType.Removable
                    strDriveTypeName = "リムーバブル ディスク"
                Case System.IO.DriveType.Fixed
                    strDriveTypeName = "ローカル ディスク"
                Case System.IO.DriveType.Network
                    strDriveTypeName = "ネットワーク ドライブ"
                Case System.IO.DriveType.Ram
                    strDriveTypeName = "RAM ディスク"
                Case Else
                    strDriveTypeName = "不明"
            End Select

            Return (strDriveTypeName)

        End Function

    End Class


    '------------------------------------------------------------------------------------
    ' XmlÆư¤Î¥Ç¡¼¥¿ ·õÑ
    '------------------------------------------------------------------------------------
    Public Class cTreeFolder

        ''' <summary>
        ''' Full path of the folder, taken from the FolderFullName attribute or
        ''' DirectoryInfo.FullName.
        ''' </summary>
        Private m_strFolderFullName As String
        Private m_strFolderName As String
        ''' <summary>
        ''' A count kept with the folder. It is 0 unless read from XML or set through FolderAmount.
        ''' </summary>
        Private m_nFolderAmount As Long
        Private m_dLastWriteTime As Date

        ''' <summary>
        ''' Starts empty in both constructors. Neither constructor adds entries.
        ''' </summary>
        Public ListFiles As List(Of cTreeFile)

        Private m_bError As Boolean

        '------------------------------------------------
        ' acquire cTreeFolder
        '------------------------------------------------
        Public Sub New(ByVal xmlNode As XmlElement)

            ' Builds a folder from a FOLDER element. FolderFullName, FolderName and LastWriteTime
            ' are required, and FolderAmount is optional.
            ListFiles = New List(Of cTreeFile)
            m_bError = False

            m_strFolderFullName = xmlNode.Attributes(XmlRDMconst.ATR_FOLDER_FOLDERFULLNAME).Value.ToString
            m_strFolderName = xmlNode.Attributes(XmlRDMconst.ATR_FOLDER_FOLDERNAME).Value.ToString

            ' Defaults to 0 first, so a missing FolderAmount attribute leaves the count at 0
            ' rather than failing.
            m_nFolderAmount = 0
            Dim attrAmount As XmlNode = xmlNode.Attributes.GetNamedItem(XmlRDMconst.ATR_FOLDER_AMOUNT)
            If attrAmount IsNot Nothing Then
                m_nFolderAmount = CLng(attrAmount.Value.ToString)
            End If

            ' CDate parses the stored text using the current culture's date rules.
            m_dLastWriteTime = CDate(xmlNode.Attributes(XmlRDMconst.ATR_FOLDER_LASTWRITETIME).Value.ToString)

        End Sub

        '------------------------------------------------
        ' acquire OriginalFolder
        '------------------------------------------------
        Public Sub New(ByVal di As DirectoryInfo)

            ' Builds a folder from a live directory. FolderAmount is not set here, so it stays at
            ' the Long default of 0.
            ListFiles = New List(Of cTreeFile)
            m_bError = False

            m_strFolderFullName = di.FullName
            m_strFolderName = di.Name
            m_dLastWriteTime = di.LastWriteTime

        End Sub

        '------------------------------------------------
        ' Property
        '------------------------------------------------
        Public Property FolderFullName() As String
            Get
                Return (m_strFolderFullName)
            End Get
            Set(ByVal value As String)
                m_strFolderFullName = value
            End Set
        End Property

        Public Property FolderName() As String
            Get
                Return (m_strFolderName)
            End Get
            Set(ByVal value As String)
                m_strFolderName = value
            End Set
        End Property

        Public Property FolderAmount() As Long
            Get
                Return (m_nFolderAmount)
            End Get
            Set(ByVal value As Long)
                m_nFolderAmount = value
            End Set
        End Property

        Public ReadOnly Property LastWriteTime() As Date
            Get
                Return (m_dLastWriteTime)
            End Get
        End Property
        Public ReadOnly Property Err() As Boolean
            Get
                Return (m_bError)
            End Get
        End Property

    End Class

    '------------------------------------------------------------------------------------
    ' XmlÆư¤Î¥Ç¡¼¥¿ ¥Õ¥¡¥¤¥ë
    '------------------------------------------------------------------------------------
    Public Class cTreeFile

        ''' <summary>
        ''' Directory part of the file's path, without the file name.
        ''' </summary>
        Private m_strFileFullPath As String
        Private m_strFileName As String
        Private m_nFileSize As Long
        Private m_dLastWriteTime As Date
        Private m_bError As Boolean

        '------------------------------------------------
        ' acquire cTreeFile
        '------------------------------------------------
        Public Sub New(ByVal xmlNode As XmlElement)
            ' Builds a file from a FILE element. All four attributes are required, and FileSize
            ' and LastWriteTime must convert with CLng and CDate.
            m_bError = False

            m_strFileFullPath = xmlNode.Attributes(XmlRDMconst.ATR_FILE_FILEFULLPATH).Value.ToString
            m_strFileName = xmlNode.Attributes(XmlRDMconst.ATR_FILE_FILENAME).Value.ToString
            m_nFileSize = CLng(xmlNode.Attributes(XmlRDMconst.ATR_FILE_SIZE).Value.ToString)
            m_dLastWriteTime = CDate(xmlNode.Attributes(XmlRDMconst.ATR_FILE_LASTWRITETIME).Value.ToString)

        End Sub

        '------------------------------------------------
        ' acquire OriginalFile
        '------------------------------------------------
        Public Sub New(ByVal fi As FileInfo)

            ' Builds a file from a live FileInfo.
            m_bError = False

            ' Keeps only the directory. For example, "C:\data\a.txt" gives FileFullPath "C:\data"
            ' and FileName "a.txt".
            m_strFileFullPath = System.IO.Path.GetDirectoryName(fi.FullName)
            m_strFileName = fi.Name
            m_nFileSize = fi.Length
            m_dLastWriteTime = fi.LastWriteTime

        End Sub

        '------------------------------------------------
        ' Property
        '------------------------------------------------
        Public Property FileFullPath() As String
            Get
                Return (m_strFileFullPath)
            End Get
            Set(ByVal value As String)
                m_strFileFullPath = value
            End Set
        End Property

        Public Property FileName() As String
            Get
                Return (m_strFileName)
            End Get
            Set(ByVal value As String)
                m_strFileName = value
            End Set
        End Property

        Public ReadOnly Property FileFullName() As String
            Get
                ' Rejoins directory and name with a backslash. For example, "C:\data" and "a.txt"
                ' give "C:\data\a.txt".
                Return (m_strFileFullPath & "\" & m_strFileName)
            End Get
        End Property

        Public ReadOnly Property FileSize() As Long
            Get
                Return (m_nFileSize)
            End Get
        End Property

        Public ReadOnly Property LastWriteTime() As Date
            Get
                Return (m_dLastWriteTime)
            End Get
        End Property

        Public ReadOnly Property Err() As Boolean
            Get
                Return (m_bError)
            End Get
        End Property

    End Class

    '------------------------------------------------------------------------------------
    ' XmlÆư¤Î¥Ç¡¼¥¿ ¥¯¥¨¥ê¡¼¥ë¡¼¥È
    '------------------------------------------------------------------------------------
    Public Class cTreeQueryRoot

        ''' <summary>
        ''' Display name of the query root node.
        ''' </summary>
        Private m_strRootName As String

        '------------------------------------------------
        ' Initial
        '------------------------------------------------
        Public Sub New(ByVal RootName As String)
            m_strRootName = RootName
        End Sub

        '------------------------------------------------
        ' Property
        '------------------------------------------------
        Public Property RootName() As String
            Get
                Return (m_strRootName)
            End Get
            Set(ByVal value As String)
                m_strRootName = value
            End Set
        End Property
    End Class

    '------------------------------------------------------------------------------------
    ' XmlÆư¤Î¥Ç¡¼¥¿ ¥¯¥¨¥ê¡¼¥Õ¥©¥ë¥À
    '------------------------------------------------------------------------------------
    Public Class cTreeQueryFolder

        ''' <summary>
        ''' Display name of a query folder, matching the QueryFolderName attribute.
        ''' </summary>
        Private m_strFolderName As String

        '------------------------------------------------
        ' Initial
        '------------------------------------------------
        Public Sub New(ByVal FolderName As String)
            m_strFolderName = FolderName
        End Sub

        '------------------------------------------------
        ' Property
        '------------------------------------------------
        Public Property FolderName() As String
            Get
                Return (m_strFolderName)
            End Get
            Set(ByVal value As String)
                m_strFolderName = value
            End Set
        End Property
    End Class

    '------------------------------------------------------------------------------------
    ' XmlÆư¤Î¥Ç¡¼¥¿ ¥¯¥¨¥ê
    '------------------------------------------------------------------------------------
    Public Class cTreeQuery
        Private m_strQueryText As String
        Private m_dQueryDate As Date

        ''' <summary>
        ''' Items of this query, filled by outside code. No constructor reads QUERYITEM elements.
        ''' </summary>
        Public QueryList As List(Of cTreeQueryItem)

        '------------------------------------------------
        ' Initial
        '------------------------------------------------
        Public Sub New(ByVal QueryText As String)
            ' A new query is stamped with the current local time from Now.
            QueryList = New List(Of cTreeQueryItem)

            m_strQueryText = QueryText
            m_dQueryDate = Now()
        End Sub

        ''' <summary>
        ''' Reads QueryText and QueryDate from a QUERY element. QueryList starts empty here, and any
        ''' items are added by the caller.
        ''' </summary>
        Public Sub New(ByVal xmlNode As XmlElement)

            QueryList = New List(Of cTreeQueryItem)

            m_strQueryText = xmlNode.Attributes(XmlRDMconst.ATR_QUERY_QUERYTEXT).Value.ToString
            m_dQueryDate = CDate((xmlNode.Attributes(XmlRDMconst.ATR_QUERY_QUERYDATE).Value.ToString))
        End Sub

        ''' <summary>
        ''' Copies text and date and builds a new list holding the same items in the same order.
        ''' Later adds or removals on either list do not change the other.
        ''' </summary>
        Public Sub New(ByVal TreeQuery As cTreeQuery)

            QueryList = New List(Of cTreeQueryItem)

            m_strQueryText = TreeQuery.m_strQueryText
            m_dQueryDate = TreeQuery.m_dQueryDate
            For Each treeQueryItem As cTreeQueryItem In TreeQuery.QueryList
                QueryList.Add(treeQueryItem)
            Next

        End Sub

        ''' <summary>
        ''' Read-only, so the text can only be set through a constructor.
        ''' </summary>
        Public ReadOnly Property QueryText() As String
            Get
                Return (m_strQueryText)
            End Get
        End Property

        Public Property QueryDate() As Date
            Get
                Return (m_dQueryDate)
            End Get
            Set(ByVal value As Date)
                m_dQueryDate = value
            End Set
        End Property
    End Class

    '------------------------------------------------------------------------------------
    ' XmlÆư¤Î¥Ç¡¼¥¿ ³°Éô¥×¥í¥°¥é¥à¥ë¡¼¥È
    '------------------------------------------------------------------------------------
    Public Class cTreeExtProgRoot
        Private m_strRootName As String
        ''' <summary>
        ''' Created at declaration, so the list exists and is empty before the constructor runs.
        ''' </summary>
        Public m_listPrograms As New List(Of cTreeExtProgram)

        '------------------------------------------------
        ' Initial
        '------------------------------------------------
        Public Sub New(ByVal RootName As String)
            m_strRootName = RootName
        End Sub

        '------------------------------------------------
        ' Property
        '------------------------------------------------
        Public Property RootName() As String
            Get
                Return (m_strRootName)
            End Get
            Set(ByVal value As String)
                m_strRootName = value
            End Set
        End Property
    End Class

    '------------------------------------------------------------------------------------
    ' XmlÆư¤Î¥Ç¡¼¥¿ ³°Éô¥×¥í¥°¥é¥à
    '------------------------------------------------------------------------------------
    Public Class cTreeExtProgram
        ''' <summary>
        ''' One external program entry.
        ''' </summary>
        Private m_strExtProgramName As String
        Private m_strQueryFolderName As String
        ''' <summary>
        ''' Query words, filled from WORD children by the XML constructor.
        ''' </summary>
        Public m_listStrQueryWord As New List(Of String)
        Private m_strXmlFile As String
        Private m_bMountDriveOnly As Boolean
        Private m_bIncludeExDrive As Boolean
        Private m_nProgramKind As Integer
        Private m_strProgram As String
        Private m_bDisplayWindow As Boolean
        ''' <summary>
        ''' Parameter entries, filled from PARAM children by the XML constructor.
        ''' </summary>
        Public m_listParams As New List(Of cProgramParam)

        '------------------------------------------------
        ' Initial
        '------------------------------------------------
        Public Sub New(ByVal Name As String)
            ' The name comes from the caller. The query folder, XML file and program text start as
            ' empty strings.
            m_strExtProgramName = Name
            m_strQueryFolderName = ""
            m_strXmlFile = ""
            ' ProgramKind starts at -1, so code reading ProgramKind must allow for it.
            ' MountDriveOnly and IncludeExDrive start False and DisplayWindow starts True.
            m_nProgramKind = -1
            m_strProgram = ""
            m_bDisplayWindow = True
        End Sub

        '------------------------------------------------
        ' from XML File
        '------------------------------------------------
        Public Sub New(ByVal xmlElm As XmlElement)

            ' Reads every EXTPROG attribute, none of them optional. ProgramKind must hold integer
            ' text for CInt.
            m_strExtProgramName = xmlElm.Attributes(XmlRDMconst.ATR_EXTPROG_NAME).Value.ToString()
            m_strQueryFolderName = xmlElm.Attributes(XmlRDMconst.ATR_EXTPROG_QUERYFOLDERNAME).Value.ToString()
            m_strXmlFile = xmlElm.Attributes(XmlRDMconst.ATR_EXTPROG_XMLFILE).Value.ToString()
            m_bMountDriveOnly = (xmlElm.Attributes(XmlRDMconst.ATR_EXTPROG_MOUNTDRIVEONLY).Value.ToString() = "True")
            m_bIncludeExDrive = (xmlElm.Attributes(XmlRDMconst.ATR_EXTPROG_INCLUDEEXDRIVE).Value.ToString() = "True")
            m_nProgramKind = CInt(xmlElm.Attributes(XmlRDMconst.ATR_EXTPROG_PROGRAMKIND).Value.ToString())
            m_strProgram = xmlElm.Attributes(XmlRDMconst.ATR_EXTPROG_PROGRAM).Value.ToString()
            m_bDisplayWindow = (xmlElm.Attributes(XmlRDMconst.ATR_EXTPROG_DISPLAYWINDOW).Value.ToString() = "True")

            Dim elm, elmWord, elmParams As XmlElement
            Dim prog As cProgramParam
            ' Each child node is cast to XmlElement by the typed loop variable, so a comment or
            ' text child would raise InvalidCastException. Children named anything other than
            ' WORDS or PARAMS are skipped. A repeated WORDS or PARAMS element adds its entries
            ' after the earlier ones.
            For Each elm In xmlElm
                If elm.Name = XmlRDMconst.TAG_EXTPROG_WORDS Then
                    ' Adds each WORD's Text attribute in document order. Every WORD must have the
                    ' Text attribute.
                    For Each elmWord In elm.ChildNodes
                        m_listStrQueryWord.Add(elmWord.Attributes(XmlRDMconst.ATR_EXTPROG_WORDS_WORD_TEXT).Value.ToString())
                    Next
                End If
                If elm.Name = XmlRDMconst.TAG_EXTPROG_PARAMS Then
                    For Each elmParams In elm.ChildNodes
                        ' Each PARAM child becomes one cProgramParam built from its four
                        ' attributes.
                        prog = New cProgramParam(elmParams)
                        m_listParams.Add(prog)
                    Next
                End If
            Next
        End Sub

        '------------------------------------------------
        ' Property
        '------------------------------------------------
        Public Property Name() As String
            Get
                Return (m_strExtProgramName)
            End Get
            Set(ByVal value As String)
                m_strExtProgramName = value
            End Set
        End Property

        Public Property QueryFolderName() As String
            Get
                Return (m_strQueryFolderName)
            End Get
            Set(ByVal value As String)
                m_strQueryFolderName = value
            End Set
        End Property

        Public Property OutPutXmlFile() As String
            Get
                Return (m_strXmlFile)
            End Get
            Set(ByVal value As String)
                m_strXmlFile = value
            End Set
        End Property

        Public Property MountDriveOnly() As Boolean
            Get
                Return (m_bMountDriveOnly)
            End Get
            Set(ByVal value As Boolean)
                m_bMountDriveOnly = value
            End Set
        End Property
        Public Property IncludeExDrive() As Boolean
            Get
                Return (m_bIncludeExDrive)
            End Get
            Set(ByVal value As Boolean)
                m_bIncludeExDrive = value
            End Set
        End Property

        Public Property ProgramKind() As Integer
            Get
                Return (m_nProgramKind)
            End Get
            Set(ByVal value As Integer)
                m_nProgramKind = value
            End Set
        End Property

        Public Property Program() As String
            Get
                Return (m_strProgram)
            End Get
            Set(ByVal value As String)
                m_strProgram = value
            End Set
        End Property

        Public Property DisplayWindow() As Boolean
            Get
                Return (m_bDisplayWindow)
            End Get
            Set(ByVal value As Boolean)
                m_bDisplayWindow = value
            End Set
        End Property

    End Class

    '------------------------------------------------------------------------------------
    ' ³°Éô¥×¥í¥°¥é¥à ¥Ñ¥é¥á¡¼¥¿¾ðÊó
    '------------------------------------------------------------------------------------
    Public Class cProgramParam
        Private m_strCommand As String
        Private m_strParam As String
        Private m_strParamType As String
        Private m_strPrompt As String

        ''' <summary>
        ''' Builds a parameter from a list view row. Sub-items 1 to 4 map to Command, Param,
        ''' ParamType and Prompt, and sub-item 0 (the row text) is not used. The row must therefore
        ''' have at least five sub-items, or indexing fails.
        ''' </summary>
        Public Sub New(ByVal lvItem As ListViewItem)
            m_strCommand = lvItem.SubItems(1).Text
            m_strParam = lvItem.SubItems(2).Text
            m_strParamType = lvItem.SubItems(3).Text
            m_strPrompt = lvItem.SubItems(4).Text
        End Sub

        ''' <summary>
        ''' Reads the four PARAM attributes, all required, as plain text with no conversion.
        ''' </summary>
        Public Sub New(ByVal xmlElm As XmlElement)
            m_strCommand = xmlElm.Attributes(XmlRDMconst.ATR_EXTPROG_PARAMS_PARAM_COMMAND).Value.ToString()
            m_strParam = xmlElm.Attributes(XmlRDMconst.ATR_EXTPROG_PARAMS_PARAM_PARAM).Value.ToString()
            m_strParamType = xmlElm.Attributes(XmlRDMconst.ATR_EXTPROG_PARAMS_PARAM_PARAMTYPE).Value.ToString()
            m_strPrompt = xmlElm.Attributes(XmlRDMconst.ATR_EXTPROG_PARAMS_PARAM_PROMPT).Value.ToString()
        End Sub

        ' ¥³¥Þ¥ó¥É
        Public Property Command() As String
            Get
                Return (m_strCommand)
            End Get
            Set(ByVal value As String)
                m_strCommand = value
            End Set
        End Property

        ' ¥Ñ¥é¥áá¼
        Public Property Param() As String
            Get
                Return (m_strParam)
            End Get
            Set(ByVal value As String)
                m_strParam = value
            End Set
        End Property

        ' ¥Ñ¥é¥á¡¼¥¿ ¥Ý¥ë¥È
        Public Property ParamType() As String
            Get
                Return (m_strParamType)
            End Get
            Set(ByVal value As String)
                m_strParamType = value
            End Set
        End Property

        ' ¥×¥í¥ó¥×¥È
        Public Property Prompt() As String
            Get
                Return (m_strPrompt)
            End Get
            Set(ByVal value As String)
                m_strPrompt = value
            End Set
        End Property
    End Class
