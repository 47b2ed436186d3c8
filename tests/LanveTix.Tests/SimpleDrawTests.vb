Imports LanveTixPlugin.DemoSimpleDraw

''' <summary>
''' Each test builds a fresh plugin and host through Drive, so any "key=value" strings passed in
''' become the plugin's options before its elements are added.
''' </summary>
Public Class SimpleDrawTests

    <Fact>
    Public Sub P1_OptionsUnitComboAndDefaults()
        Dim plugin As New PluginClass
        Dim host = Drive(plugin)
        ' The host keeps the plugin's options under the plugin's Name. PluginOptions returns a
        ' Hashtable keyed 0, 1, … whose ArrayLists hold key, description and short name. The
        ' note's key is plain "Text", while the unit's key carries the pluginId prefix.
        Dim options As Hashtable = plugin.PluginOptions(host.PluginOptions(plugin.Name))
        Assert.Equal(New Object() {"Text", "A note", "note"}, CType(options(0), ArrayList).ToArray())
        Assert.Equal(New Object() {plugin.pluginId & "unit", "Type of unit to use", "unit"}, CType(options(1), ArrayList).ToArray())
        ' ComboBoxes is looked up by the unit option's prefixed key, the first item of its
        ' ArrayList, and maps each unit value to its label.
        Dim units As Hashtable = plugin.ComboBoxes()(CType(options(1), ArrayList)(0))
        Assert.Equal("Celsius Unit", units("celsius"))
        Assert.Equal("Fahrenheit Unit", units("fahrenheit"))
        ' With no settings passed to Drive, the host's options hold the plugin's defaults.
        Assert.Equal("celsius", host.PluginOptions(plugin.Name)("unit"))
        Assert.Equal("for demo purposes", host.PluginOptions(plugin.Name)("note"))
    End Sub

    <Fact>
    Public Sub P2_ElementsListedAndTemperatureSized()
        Dim plugin As New PluginClass
        Dim host = Drive(plugin)
        Dim sensors = plugin.AvailableSensors(host.PluginOptions(plugin.Name))
        Assert.Equal("Temperature (in celsius)", sensors(plugin.pluginId & "temp"))
        Assert.Equal("Usage", sensors(plugin.pluginId & "usage"))
        Dim temp = host.Elements(plugin.pluginId & "temp")
        Assert.Equal(New Object() {100, 41, 5}, New Object() {temp("width"), temp("height"), temp("maxnum")})
        Assert.False(host.Elements(plugin.pluginId & "usage").ContainsKey("width"))
    End Sub

    <Fact>
    Public Sub P3_ValuesThroughCallBacksDrawnByTheHost()
        Dim plugin As New PluginClass
        Dim host = Drive(plugin)
        ' After one tick, the values are in the host's "GLOBAL_CachedValues" store and nothing
        ' printed starts with "display" or "draw".
        host.Tick(plugin, 1)
        Assert.Equal(50, host.Stores("GLOBAL_CachedValues")(plugin.pluginId & "temp"))
        Assert.Equal(55, host.Stores("GLOBAL_CachedValues")(plugin.pluginId & "usage"))
        ' A sensor key the plugin does not know still yields a value of 0.
        Assert.Equal(0, plugin.CallBacks("unknown")("value"))
        Assert.DoesNotContain(host.Printed.Cast(Of String)(), Function(line) line.StartsWith("display") Or line.StartsWith("draw"))
    End Sub

    <Fact>
    Public Sub AnyUnitButCelsiusGivesTheSecondTemperature()
        Dim plugin As New PluginClass
        ' Drive splits "unit=fahrenheit" at its first "=" into key "unit" and value "fahrenheit".
        Dim host = Drive(plugin, "unit=fahrenheit")
        host.Tick(plugin, 1)
        ' The same first tick that caches 50 under celsius in P3 prints 102 here.
        Assert.Contains("value " & plugin.pluginId & "temp = 102", host.Printed.Cast(Of String)())
        Assert.Equal("Temperature (in fahrenheit)", plugin.AvailableSensors(host.PluginOptions(plugin.Name))(plugin.pluginId & "temp"))
    End Sub

End Class
