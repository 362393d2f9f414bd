Imports System.Windows.Forms
Imports System.IO
Imports System.Xml


Public Class CommonClass

    ''' <summary>
    ''' Overwrites the value of every add entry in appSettings whose key equals strKey, then saves
    ''' the whole file. If no entry has that key, the file is saved unchanged and nothing is added.
    ''' </summary>
    Public Shared Sub UpdateAppConfig(ByVal strKey As String, ByVal value As Object)


        Dim testAppConfigPath As String
        Dim assembly As System.Reflection.Assembly
        assembly = System.Reflection.Assembly.GetExecutingAssembly()

        ' The file sits beside the running assembly: C:\Tools\App.exe gives
        ' C:\Tools\App.exe.config.
        testAppConfigPath = System.IO.Path.GetDirectoryName(assembly.Location) & "\" & assembly.GetName.Name & ".exe.config"


        Dim testAppConfigDocument As New XmlDocument
        'load the specified application configuration file
        testAppConfigDocument.Load(testAppConfigPath)

        Dim appSettingsNode, settingNode As XmlNode


        appSettingsNode = testAppConfigDocument.Item("configuration").Item("appSettings")


        'iterate through all the appSettings child nodes
        For Each settingNode In testAppConfigDocument.Item("configuration").Item("appSettings")
            If settingNode.Name = "add" Then

                If settingNode.Attributes.GetNamedItem("key").Value = strKey Then

                    settingNode.Attributes.GetNamedItem("value").Value = value
                End If

            End If
        Next

        'save the updated appSettings node to the application configuration file
        testAppConfigDocument.Save(testAppConfigPath)

    End Sub

    ''' <summary>
    ''' Appends without looking for an existing key, so adding the same key twice leaves two entries
    ''' with it.
    ''' </summary>
    Public Shared Sub AddAppConfig(ByVal strKey As String, ByVal value As Object)


        Dim testAppConfigPath As String
        Dim assembly As System.Reflection.Assembly
        assembly = System.Reflection.Assembly.GetExecutingAssembly()

        testAppConfigPath = System.IO.Path.GetDirectoryName(assembly.Location) & "\" & assembly.GetName.Name & ".exe.config"


        Dim testAppConfigDocument As New XmlDocument
        'load the specified application configuration file
        testAppConfigDocument.Load(testAppConfigPath)

        Dim appSettingsNode As XmlNode


        appSettingsNode = testAppConfigDocument.Item("configuration").Item("appSettings")


        Dim xmlNewMenu As XmlElement
        xmlNewMenu = testAppConfigDocument.CreateElement("add")
        xmlNewMenu.SetAttribute("key", strKey)
        xmlNewMenu.SetAttribute("value", value)


        appSettingsNode.AppendChild(xmlNewMenu)
        testAppConfigDocument.Save(testAppConfigPath)

    End Sub


End Class
