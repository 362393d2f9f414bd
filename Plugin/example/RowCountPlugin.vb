Imports Plugin

''' <summary>
''' Example of the plug-in contract: reports through the host how many rows its list shows.
''' </summary>
Public Class RowCountPlugin
    Implements IPlugin

    Private m_Host As IPluginHost

    Public ReadOnly Property Name() As String Implements IPlugin.Name
        Get
            Return "表示中の行数"
        End Get
    End Property

    Public Property Host() As IPluginHost Implements IPlugin.Host
        Get
            Return m_Host
        End Get
        Set(ByVal value As IPluginHost)
            m_Host = value
        End Set
    End Property

    Public Sub Run() Implements IPlugin.Run
        m_Host.ShowMessage(Me, CStr(m_Host.parentListView.Items.Count) & "行を表示しています")
    End Sub

End Class
