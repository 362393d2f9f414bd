' Edits the running executable's own .exe.config XML file in place, changing or adding entries
' under configuration/appSettings. Each method rebuilds the config path from the executing
' assembly, loads the whole document, edits it and saves it back over the same file, so every call
' reaches disk at once.
Imports System.Windows.Forms
Imports System.IO
Imports System.Xml


Public Class CommonClass

    Public Shared Sub UpdateAppConfig(ByVal strKey As String, ByVal value As Object)


        Dim strAppConfigPath As String
        Dim assembly As System.Reflection.Assembly
        assembly = System.Reflection.Assembly.GetExecutingAssembly()

        ' The ".exe" suffix is fixed: an assembly named rdmgr located in C:\Tools gives
        ' C:\Tools\rdmgr.exe.config.
        strAppConfigPath = System.IO.Path.GetDirectoryName(assembly.Location) & "\" & assembly.GetName.Name & ".exe.config"


        Dim appConfigDocument As New XmlDocument
        'load the specified application configuration file
        appConfigDocument.Load(strAppConfigPath)

        Dim appSettingsNode, settingNode As XmlNode


        ' Item returns the first child element of that name; if either element is absent it yields
        ' Nothing and the next member access throws.
        appSettingsNode = appConfigDocument.Item("configuration").Item("appSettings")


        'iterate through all the appSettings child nodes
        For Each settingNode In appSettingsNode
            If settingNode.Name = "add" Then

                ' Every add element whose key matches is changed, so duplicated keys all get the
                ' value; when none match, the file is saved unchanged.
                If settingNode.Attributes.GetNamedItem("key").Value = strKey Then

                    settingNode.Attributes.GetNamedItem("value").Value = value
                End If

            End If
        Next

        'save the updated appSettings node to the application configuration file
        appConfigDocument.Save(strAppConfigPath)

    End Sub

    Public Shared Sub AddAppConfig(ByVal strKey As String, ByVal value As Object)


        Dim strAppConfigPath As String
        Dim assembly As System.Reflection.Assembly
        assembly = System.Reflection.Assembly.GetExecutingAssembly()

        strAppConfigPath = System.IO.Path.GetDirectoryName(assembly.Location) & "\" & assembly.GetName.Name & ".exe.config"


        Dim appConfigDocument As New XmlDocument
        'load the specified application configuration file
        appConfigDocument.Load(strAppConfigPath)

        Dim appSettingsNode As XmlNode


        appSettingsNode = appConfigDocument.Item("configuration").Item("appSettings")


        Dim xmlNewSetting As XmlElement
        xmlNewSetting = appConfigDocument.CreateElement("add")
        xmlNewSetting.SetAttribute("key", strKey)
        xmlNewSetting.SetAttribute("value", value)


        ' No check for an existing key is made, so adding a key already present leaves two add
        ' elements, and UpdateAppConfig afterwards rewrites both.
        appSettingsNode.AppendChild(xmlNewSetting)
        appConfigDocument.Save(strAppConfigPath)

    End Sub


End Class
