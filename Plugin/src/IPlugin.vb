''' <summary>
''' Implemented by each add-on module. The host hands itself over through Host before the module
''' is listed, and calls Run when the user picks the module by its Name.
''' </summary>
Public Interface IPlugin
    ReadOnly Property Name() As String
    Property Host() As IPluginHost

    Sub Run()
End Interface
