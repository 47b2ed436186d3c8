Imports LanveTixPlugin.Interfaces
Imports LanveTixHost

Module Hosting

    ''' <summary>Loads a plugin into the host stand-in and adds its elements, as the host's start does with key=value arguments.</summary>
    Function Drive(ByVal plugin As IPlugin, ByVal ParamArray settings As String()) As Host
        Dim host As New Host
        Dim table As New Hashtable
        For Each setting In settings
            table(setting.Substring(0, setting.IndexOf("="))) = setting.Substring(setting.IndexOf("=") + 1)
        Next
        host.Load(plugin, table)
        host.AddElements(plugin, table)
        Return host
    End Function

End Module
