Imports System.Reflection

''' <summary>
''' Starts the main window as the program does and reaches the parts of it a user reaches by mouse.
''' </summary>
Friend Module Ui

    ''' <summary>
    ''' Gives the test its own application data folder, and so its own catalogue file.
    ''' </summary>
    Function NewDataFolder() As String
        Dim strFolder As String = Path.Combine(Path.GetTempPath(), "rdmgr-test-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(strFolder)
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", strFolder)
        Return strFolder
    End Function

    Function StartManager(Optional ByVal strCatalog As String = Nothing) As Manager
        NewDataFolder()
        If strCatalog IsNot Nothing Then
            Directory.CreateDirectory(Path.GetDirectoryName(Manager.CatalogFileName))
            File.WriteAllText(Manager.CatalogFileName, strCatalog)
        End If
        Dim form As New Manager()
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    Function CallPrivate(ByVal target As Object, ByVal strName As String, ByVal ParamArray args() As Object) As Object
        For Each method As MethodInfo In target.GetType().GetMethods(BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)
            If method.Name = strName AndAlso method.GetParameters().Length = args.Length Then
                Dim bFits As Boolean = True
                For i As Integer = 0 To args.Length - 1
                    If args(i) IsNot Nothing AndAlso Not method.GetParameters()(i).ParameterType.IsInstanceOfType(args(i)) Then bFits = False
                Next
                If bFits Then Return method.Invoke(target, args)
            End If
        Next
        Throw New MissingMethodException(strName)
    End Function

    Function GetPrivate(ByVal target As Object, ByVal strName As String) As Object
        Return target.GetType().GetField(strName, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(target)
    End Function

    Sub SetPrivate(ByVal target As Object, ByVal strName As String, ByVal value As Object)
        target.GetType().GetField(strName, BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(target, value)
    End Sub

    ''' <summary>
    ''' Hands the next window of this type name that opens to answer, as a user would answer it.
    ''' Stopping the timer it returns gives up waiting.
    ''' </summary>
    Function OnDialog(ByVal strTypeName As String, ByVal answer As Action(Of Form)) As Timer
        Dim timer As New Timer()
        timer.Interval = 50
        AddHandler timer.Tick, Sub()
                                   For Each form As Form In Application.OpenForms
                                       If form.GetType().Name = strTypeName AndAlso form.Visible Then
                                           timer.Stop()
                                           answer(form)
                                           Exit For
                                       End If
                                   Next
                               End Sub
        timer.Start()
        Return timer
    End Function

    ''' <summary>
    ''' Answers the next message box with answer and hands its text to record.
    ''' </summary>
    Function OnMessageBox(ByVal answer As DialogResult, Optional ByVal record As Action(Of String) = Nothing) As Timer
        Return OnDialog("MessageBoxForm", Sub(form)
                                              If record IsNot Nothing Then record(CStr(GetPrivate(form, "msgbox_text")))
                                              form.DialogResult = answer
                                          End Sub)
    End Function

    ''' <summary>
    ''' The first child whose text starts with strText.
    ''' </summary>
    Function Child(ByVal node As TreeNode, ByVal strText As String) As TreeNode
        For Each nodeChild As TreeNode In node.Nodes
            If nodeChild.Text.StartsWith(strText) Then Return nodeChild
        Next
        Throw New ArgumentException(strText & " not under " & node.Text)
    End Function

    ''' <summary>
    ''' What a right click on the node leaves behind: the node its context menu acts on.
    ''' </summary>
    Sub RightClick(ByVal form As Manager, ByVal node As TreeNode)
        SetPrivate(form, "g_tvNodeFocus", node)
    End Sub

    Function Rows(ByVal form As Manager) As List(Of String)
        Dim list As New List(Of String)
        For Each item As ListViewItem In form.ListView.Items
            list.Add(item.Text)
        Next
        Return list
    End Function

    ''' <summary>
    ''' Drops data on the control at a point in its client area, as the mouse would; given
    ''' "OnDragOver", drags it over that point instead.
    ''' </summary>
    Sub DropOn(ByVal control As Control, ByVal ptClient As Drawing.Point, ByVal data As Object, ByVal effect As DragDropEffects, Optional ByVal strEvent As String = "OnDragDrop")
        Dim ptScreen As Drawing.Point = control.PointToScreen(ptClient)
        Dim e As New DragEventArgs(New DataObject(data), 0, ptScreen.X, ptScreen.Y, DragDropEffects.All, effect)
        CallPrivate(control, strEvent, e)
    End Sub

    Function Center(ByVal rect As Drawing.Rectangle) As Drawing.Point
        Return New Drawing.Point(rect.X + rect.Width \ 2, rect.Y + rect.Height \ 2)
    End Function

    ''' <summary>
    ''' Types a new label over the node, as editing it in the tree does.
    ''' </summary>
    Sub Rename(ByVal node As TreeNode, ByVal strText As String)
        If Not node.IsEditing Then node.BeginEdit()
        node.TreeView.Controls(0).Text = strText
        node.EndEdit(False)
    End Sub

End Module
