' Declares what a host gives its plugins: its main form, a tree view and a list view with their
' image lists, and a way to show messages.
Imports System.Windows.Forms
Public Interface IPluginHost
    ReadOnly Property MainForm() As Form
    ReadOnly Property parentTreeView() As TreeView
    ReadOnly Property parentTreeViewImage() As ImageList
    ReadOnly Property parentListView() As ListView
    ReadOnly Property parentListViewImage() As ImageList
    ReadOnly Property parentListViewType() As Integer

    Sub ShowMessage(ByVal plugin As IPlugin, ByVal msg As String)
End Interface
