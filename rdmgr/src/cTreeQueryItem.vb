' Builds one search result entry from a folder node, a file, or an XML element that stored such an
' entry, and exposes its fields through properties. Each constructor removes a leading drive such
' as "C:" from FileFullPath, so the path reads relative to a volume. VolumeName and VolumeNumber
' name that volume; the folder and file constructors leave both empty for the caller to set
' through their setters. Only the TreeNode constructor records LinkTvNode.
Imports System.Xml
Imports System.Windows.Forms

Public Class cTreeQueryItem
    Private m_strVolumeName As String
    Private m_strVolumeNumber As String
    Private m_strFileFullPath As String
    Private m_strFileFullName As String
    Private m_strFileName As String
    Private m_nFileSize As Long
    Private m_dLastWriteTime As Date
    Private m_bIsFolder As Boolean
    Private m_LinkTvNode As TreeNode
    Private m_bError As Boolean = False

    Public Sub New(ByVal tvNode As TreeNode)
        ' The node's Tag must hold a cTreeFolder, or CType throws.
        Dim dir As cTreeFolder = CType(tvNode.Tag, cTreeFolder)
        m_strVolumeName = ""
        m_strVolumeNumber = ""
        'Volume Name 対応⇒フルパス頭からドライブは除去
        m_strFileFullPath = dir.FolderFullName
        ' The path needs at least two characters for Substring(1, 1); "C:\data" becomes "\data",
        ' while FileFullName below keeps the drive.
        If (m_strFileFullPath.Substring(1, 1) = ":") Then
            m_strFileFullPath = m_strFileFullPath.Substring(2)
        End If
        m_strFileName = dir.FolderName
        m_strFileFullName = dir.FolderFullName
        ' Folders carry no size, so FileSize is 0 for them.
        m_nFileSize = 0
        m_dLastWriteTime = dir.LastWriteTime
        m_bIsFolder = True
        m_LinkTvNode = tvNode
    End Sub
    Public Sub New(ByVal File As cTreeFile)
        m_strVolumeName = ""
        m_strVolumeNumber = ""
        m_strFileFullPath = File.FileFullPath
        If (m_strFileFullPath.Substring(1, 1) = ":") Then
            m_strFileFullPath = m_strFileFullPath.Substring(2)
        End If
        m_strFileName = File.FileName
        m_strFileFullName = File.FileFullName
        m_nFileSize = File.FileSize
        m_dLastWriteTime = File.LastWriteTime
        ' LinkTvNode stays Nothing for file entries.
        m_bIsFolder = False
    End Sub
    Public Sub New(ByVal xmlNode As XmlElement)
        ' Every attribute read here must be present; a missing one yields Nothing and .Value then
        ' throws.
        m_strVolumeName = xmlNode.Attributes(XmlRDMconst.ATR_QUERYITEM_VOLUMENAME).Value.ToString
        m_strVolumeNumber = xmlNode.Attributes(XmlRDMconst.ATR_QUERYITEM_VOLUMENUMBER).Value.ToString
        m_strFileFullPath = xmlNode.Attributes(XmlRDMconst.ATR_QUERYITEM_FILEFULLPATH).Value.ToString
        ' The length check lets paths shorter than two characters pass through unchanged.
        If m_strFileFullPath.Length >= 2 AndAlso m_strFileFullPath.Substring(1, 1) = ":" Then
            m_strFileFullPath = m_strFileFullPath.Substring(2)
        End If
        ' No FileFullName attribute is read, so FileFullName stays Nothing for entries loaded from
        ' XML.
        m_strFileName = xmlNode.Attributes(XmlRDMconst.ATR_QUERYITEM_FILENAME).Value.ToString
        ' The size text must convert to Long and the date text below to Date under the current
        ' culture, or the conversion throws.
        m_nFileSize = CType(xmlNode.Attributes(XmlRDMconst.ATR_QUERYITEM_FILESIZE).Value.ToString, Long)
        m_dLastWriteTime = xmlNode.Attributes(XmlRDMconst.ATR_QUERYITEM_LASTWRITETIME).Value.ToString
        ' Only the exact text "True", as Boolean.ToString writes it, marks a folder; "true" reads
        ' as a file.
        m_bIsFolder = (xmlNode.Attributes(XmlRDMconst.ATR_QUERYITEM_ISFOLDER).Value.ToString = "True")
    End Sub
    Public Property VolumeName() As String
        Get
            Return m_strVolumeName
        End Get
        Set(ByVal value As String)
            m_strVolumeName = value
        End Set
    End Property
    Public Property VolumeNumber() As String
        Get
            Return m_strVolumeNumber
        End Get
        Set(ByVal value As String)
            m_strVolumeNumber = value
        End Set
    End Property
    Public Property FileFullPath() As String
        Get
            Return m_strFileFullPath
        End Get
        Set(ByVal value As String)
            m_strFileFullPath = value
        End Set
    End Property
    Public Property FileName() As String
        Get
            Return m_strFileName
        End Get
        Set(ByVal value As String)
            m_strFileName = value
        End Set
    End Property
    Public ReadOnly Property FileFullName() As String
        Get
            Return m_strFileFullName
        End Get
    End Property
    Public ReadOnly Property FileSize() As Long
        Get
            Return m_nFileSize
        End Get
    End Property
    Public ReadOnly Property LastWriteTime() As Date
        Get
            Return m_dLastWriteTime
        End Get
    End Property
    Public ReadOnly Property IsFolder() As Boolean
        Get
            Return m_bIsFolder
        End Get
    End Property
    Public ReadOnly Property LinkTvNode() As TreeNode
        Get
            Return m_LinkTvNode
        End Get
    End Property
    Public ReadOnly Property Err() As Boolean
        Get
            Return m_bError
        End Get
    End Property
End Class
