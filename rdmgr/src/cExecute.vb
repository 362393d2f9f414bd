' Starts a configured external program after writing an XML file that lists catalogued files whose
' names match query patterns. ExecExtProg builds the command line from the program's parameters,
' asking the user through dialogs where needed, then calls SaveXmlFile and starts the process only
' if that returns True, so the file exists before the program runs. SaveXmlFile gathers the
' patterns either from a favorites category or from the program's own list and, per pattern, calls
' QueryFiles. QueryFiles walks the catalog tree of drives and folders recursively, filters drives,
' matches file names by case-insensitive regular expression and uses GetDriveInfo to put the
' owning drive's letter on each path.
Imports System.Windows.Forms
Imports System.Text.RegularExpressions
Imports System.Xml

Public Class cExecute

    ''' <summary>
    ''' Returns False when any dialog is cancelled or the start throws; in both cases nothing after
    ''' that point runs.
    ''' </summary>
    Public Shared Function ExecExtProg(ByVal Program As cTreeExtProgram, window As IWin32Window, _
                                       ByVal tvNodeFavorite As TreeNode, ByVal tvNodeComputer As TreeNode) As Boolean

        ' The program kind 実行しない (index 2 in the edit dialog) means only the match file is
        ' written and nothing is started.
        If Program.ProgramKind = 2 Then
            Return SaveXmlFile(Program, tvNodeFavorite, tvNodeComputer)
        End If

        Dim procStartInfo As New System.Diagnostics.ProcessStartInfo()

        '起動するファイルを指定する
        procStartInfo.FileName = Program.Program
        '標準入力をリダイレクトしない
        procStartInfo.RedirectStandardInput = False
        '標準出力をリダイレクトしない
        procStartInfo.RedirectStandardOutput = False
        'プロセス起動にシェルを利用するか
        procStartInfo.UseShellExecute = True

        '窓を表示するか
        procStartInfo.CreateNoWindow = Not Program.DisplayWindow

        Dim i As Integer
        Dim oProgramParam As cProgramParam
        Dim strExecParam As String
        strExecParam = ""
        ' i counts parameters so the separating space goes before each one except the first.
        i = 0
        ' Each parameter adds its Command directly followed by the entered or picked value, with
        ' one space between parameters. A picked folder or file is put in double quotes, so Command
        ' "-o " and folder C:\My Files give -o "C:\My Files" and the path stays one argument; a
        ' drive root's closing backslash is doubled so that it does not escape the quote.
        For Each oProgramParam In Program.m_listParams
            '引数をセットする
            If i > 0 Then
                strExecParam = strExecParam & " "
            End If
            ' Command is always appended, so a parameter whose Param is none of the three cases
            ' below contributes its Command text alone.
            strExecParam = strExecParam & oProgramParam.Command
            Select Case oProgramParam.Param
                Case "(入力)"
                    Dim oInput As New frmExecInputDlg(oProgramParam.ParamType, oProgramParam.Prompt)
                    If oInput.ShowDialog(window) <> DialogResult.OK Then
                        oInput.Dispose()
                        ' Because the XML is written only after this loop, cancelling here leaves
                        ' any existing output file untouched and starts nothing.
                        Return False
                    End If
                    ' The entered value is appended without quotes, so a value containing spaces
                    ' reaches the program as several arguments.
                    strExecParam = strExecParam & oInput.Value
                    oInput.Dispose()

                Case "(フォルダ選択)"
                    Dim oDlg As New FolderBrowserDialog
                    oDlg.Description = oProgramParam.Prompt
                    oDlg.ShowNewFolderButton = True
                    If oDlg.ShowDialog() <> DialogResult.OK Then
                        oDlg.Dispose()
                        Return False
                    End If

                    strExecParam = strExecParam & """" & oDlg.SelectedPath & If(oDlg.SelectedPath.EndsWith("\"), "\", "") & """"
                    oDlg.Dispose()

                Case "(ファイル選択)"
                    Dim oDlg As New OpenFileDialog
                    oDlg.Title = oProgramParam.Prompt
                    oDlg.RestoreDirectory = True
                    oDlg.Filter = "全てのファイル(*.*)|*.*"
                    If oDlg.ShowDialog(window) <> DialogResult.OK Then
                        oDlg.Dispose()
                        Return False
                    End If
                    ' No backslash doubling is needed here because a chosen file name does not end
                    ' in a backslash.
                    strExecParam = strExecParam & """" & oDlg.FileName & """"
                    oDlg.Dispose()
                Case Else

            End Select

            i = i + 1
        Next
        procStartInfo.Arguments = strExecParam

        ' As shown, SaveXmlFile returns only True; a failure inside it, such as an invalid pattern
        ' or an unwritable output path, arrives as an exception out of this method instead.
        If SaveXmlFile(Program, tvNodeFavorite, tvNodeComputer) = False Then
            Return False
        End If

        Dim p As System.Diagnostics.Process
        Try
            p = System.Diagnostics.Process.Start(procStartInfo)
            ' Start can return Nothing when the shell hands the file to an already running
            ' process; disposing only releases the handle and does not end the program.
            If p IsNot Nothing Then p.Dispose()
            Return True
        Catch ex As Exception
            'エラーが発生したとき
            MsgBox(ex.Message, MsgBoxStyle.Critical, "プログラム実行エラー")
        End Try
        ' Reached only after the catch has shown the error message.
        Return False
    End Function

    ''' <summary>
    ''' Writes a DOC root holding one query element per pattern, each holding the matching file
    ''' elements, and overwrites OutPutXmlFile.
    ''' </summary>
    Public Shared Function SaveXmlFile(ByVal Program As cTreeExtProgram, _
                                       ByVal tvNodeFavorite As TreeNode, ByVal tvNodeComputer As TreeNode) As Boolean


        Dim queryList As List(Of String)
        Dim strQueryWord As String

        Dim xmlDoc As XmlDocument = New XmlDocument
        Dim xmlDec As XmlDeclaration
        xmlDec = xmlDoc.CreateXmlDeclaration("1.0", "UTF-8", Nothing)

        xmlDoc.AppendChild(xmlDec)

        Dim xmlElmDoc As XmlElement

        xmlElmDoc = xmlDoc.CreateElement("DOC")
        xmlDoc.AppendChild(xmlElmDoc)


        queryList = New List(Of String)
        ' The text (検索フォルダの一部) selects the program's own word list; any other value names a
        ' favorites category whose child node texts become the patterns. If no category has that
        ' name, the file is still written with an empty DOC.
        If Program.QueryFolderName <> "(検索フォルダの一部)" Then
            For Each nodeFavoriteCategory As TreeNode In tvNodeFavorite.Nodes
                If nodeFavoriteCategory.Text = Program.QueryFolderName Then
                    For Each nodeFavoriteItem As TreeNode In nodeFavoriteCategory.Nodes
                        queryList.Add(nodeFavoriteItem.Text)
                    Next
                    ' Only the first category with a matching name is used.
                    Exit For
                End If
            Next
        Else
            For Each strQueryWord In Program.m_listStrQueryWord
                queryList.Add(strQueryWord)
            Next
        End If

        Dim xmlElmQuery As XmlElement
        Dim xmlAttrQueryText As XmlAttribute
        ' Repeated patterns each get their own query element with a full set of matches.
        For Each strQueryWord In queryList
            xmlElmQuery = xmlDoc.CreateElement(XmlRDMconst.TAG_QUERY)

            xmlAttrQueryText = xmlDoc.CreateAttribute(XmlRDMconst.ATR_QUERY_QUERYTEXT)
            xmlAttrQueryText.Value = strQueryWord
            xmlElmQuery.Attributes.Append(xmlAttrQueryText)
            xmlElmDoc.AppendChild(xmlElmQuery)

            QueryFiles(strQueryWord, xmlDoc, xmlElmQuery, tvNodeComputer, Program.IncludeExDrive, Program.MountDriveOnly)
            ' Lets the window repaint and handle input between patterns, since a large catalog can
            ' take a while per pattern.
            My.Application.DoEvents()
        Next

        xmlDoc.Save(Program.OutPutXmlFile)


        Return True
    End Function

    ''' <summary>
    ''' Depth first: each child's subtree is searched before that child's own files, so in the XML a
    ''' folder's matches follow those of its subfolders. All matches are appended flat under
    ''' xmlElmParent. Returns True on every path.
    ''' </summary>
    Public Shared Function QueryFiles(ByVal QueryText As String, ByVal xmlDoc As XmlDocument, _
                                ByVal xmlElmParent As XmlElement, _
                                ByVal tvNodeParent As TreeNode, _
                                ByVal bIncludeExDrive As Boolean, _
                                ByVal bMountDriveOnly As Boolean) As Boolean

        Dim nodeI As TreeNode
        Dim drvI As cTreeDrive
        Dim fileI As cTreeFile
        Dim bExecFlag As Boolean = True

        For Each nodeI In tvNodeParent.Nodes
            bExecFlag = True
            ' Filtering applies only to drive nodes; broken drives are always skipped, excluded
            ' drives unless bIncludeExDrive is set, and unmounted drives when bMountDriveOnly is
            ' set. Folder nodes are always searched.
            If TypeOf (nodeI.Tag) Is cTreeDrive Then
                drvI = nodeI.Tag
                If drvI.Broken = False Then
                    If ((bIncludeExDrive = False) AndAlso (drvI.ExcludeQuery = True)) Then
                        bExecFlag = False
                        Continue For
                    End If


                    If bMountDriveOnly = True Then
                        If drvI.Mount = False Then
                            bExecFlag = False
                            Continue For
                        End If

                    End If

                Else
                    bExecFlag = False
                    Continue For    '壊れたメディアは常にスキップ
                End If
            End If

            If bExecFlag = True Then
                QueryFiles(QueryText, xmlDoc, xmlElmParent, nodeI, bIncludeExDrive, bMountDriveOnly)

                Dim listTreeFiles As List(Of cTreeFile)
                ' Any child whose Tag is not a drive is cast to cTreeFolder, so every node under
                ' the root must carry one of these two types or the cast throws.
                If TypeOf (nodeI.Tag) Is cTreeDrive Then
                    listTreeFiles = CType(nodeI.Tag, cTreeDrive).ListFiles
                Else
                    listTreeFiles = CType(nodeI.Tag, cTreeFolder).ListFiles
                End If

                For Each fileI In listTreeFiles
                    ' QueryText is a regular expression matched anywhere in the name: txt matches
                    ' notes.txt and also txtfile.doc, while a wildcard such as *.txt is an invalid
                    ' pattern and throws.
                    If MatchStringsByRegularExpression(QueryText, fileI.FileName) Then


                        ' nodeI is always a child here, so GetDriveInfo can climb from it; if no
                        ' ancestor is a drive it returns Nothing and the DriveLetter access below
                        ' throws.
                        drvI = GetDriveInfo(nodeI)

                        Dim xmlElmFile As XmlElement
                        Dim xmlAttr As XmlAttribute

                        xmlElmFile = xmlDoc.CreateElement(XmlRDMconst.TAG_FILE)

                        xmlAttr = xmlDoc.CreateAttribute(XmlRDMconst.ATR_FILE_FILENAME)
                        xmlAttr.Value = fileI.FileName
                        xmlElmFile.Attributes.Append(xmlAttr)


                        xmlAttr = xmlDoc.CreateAttribute(XmlRDMconst.ATR_FILE_FILEFULLPATH)
                        Dim strTmp As String

                        strTmp = fileI.FileFullPath
                        ' The stored letter is replaced by the owning drive's DriveLetter:
                        ' E:\docs\a.txt loses E: to give \docs\a.txt, which then gets the drive's
                        ' letter in front. A path without a colon at index 1 is prefixed
                        ' unchanged.
                        If fileI.FileFullPath.Length > 2 Then
                            If fileI.FileFullPath.Substring(1, 1) = ":" Then
                                strTmp = fileI.FileFullPath.Substring(2)
                            End If
                        End If
                        strTmp = drvI.DriveLetter & strTmp

                        xmlAttr.Value = strTmp

                        xmlElmFile.Attributes.Append(xmlAttr)


                        xmlAttr = xmlDoc.CreateAttribute(XmlRDMconst.ATR_FILE_SIZE)
                        xmlAttr.Value = fileI.FileSize
                        xmlElmFile.Attributes.Append(xmlAttr)

                        xmlAttr = xmlDoc.CreateAttribute(XmlRDMconst.ATR_FILE_LASTWRITETIME)
                        xmlAttr.Value = fileI.LastWriteTime
                        xmlElmFile.Attributes.Append(xmlAttr)

                        xmlElmParent.AppendChild(xmlElmFile)
                    End If
                Next
            End If
        Next
        Return True

    End Function

    Public Shared Function MatchStringsByRegularExpression(ByVal strExpression As String, ByVal strSource As String) As Boolean

        Dim rgx As Regex
        Dim mc As Match
        ' A new Regex is built on every call, and an invalid pattern throws here, ending the whole
        ' search before the XML file is saved.
        rgx = New Regex(strExpression, RegexOptions.IgnoreCase)

        mc = rgx.Match(strSource)
        Return mc.Success()
    End Function


    ''' <summary>
    ''' Returns the node's own drive if it is one, otherwise the nearest drive ancestor, or Nothing
    ''' when the top is reached without one.
    ''' </summary>
    Public Shared Function GetDriveInfo(ByVal tvNodeCurrent As TreeNode) As cTreeDrive
        If TypeOf (tvNodeCurrent.Tag) Is cTreeDrive Then
            Return tvNodeCurrent.Tag
        End If
        ' A top-level node that is not a drive has no Parent, so nodeCurr would be Nothing and the
        ' loop test would throw; callers pass child nodes.
        Dim nodeCurr As TreeNode = tvNodeCurrent.Parent

        Do Until TypeOf (nodeCurr.Tag) Is cTreeDrive
            ' Parent is checked before moving up, so the topmost node's Tag is still tested by the
            ' loop condition.
            If nodeCurr.Parent Is Nothing Then
                Return Nothing
            End If

            nodeCurr = nodeCurr.Parent
        Loop
        Return nodeCurr.Tag


    End Function

End Class
