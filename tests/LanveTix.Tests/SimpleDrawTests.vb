Imports LanveTixPlugin.DemoSimpleDraw

Public Class SimpleDrawTests

    <Fact>
    Public Sub P1_OptionsUnitComboAndDefaults()
        Dim plugin As New PluginClass
        Dim options As Hashtable = plugin.PluginOptions(plugin.PluginOptionsDefault())
        Assert.Equal(New Object() {"Text", "A note", "note"}, CType(options(0), ArrayList).ToArray())
        Assert.Equal(New Object() {plugin.pluginId & "unit", "Type of unit to use", "unit"}, CType(options(1), ArrayList).ToArray())
        Dim units As Hashtable = plugin.ComboBoxes()(CType(options(1), ArrayList)(0))
        Assert.Equal("Celsius Unit", units("celsius"))
        Assert.Equal("Fahrenheit Unit", units("fahrenheit"))
        Dim defaults As Hashtable = plugin.PluginOptionsDefault()
        Assert.Equal("celsius", defaults("unit"))
        Assert.Equal("for demo purposes", defaults("note"))
    End Sub

End Class
