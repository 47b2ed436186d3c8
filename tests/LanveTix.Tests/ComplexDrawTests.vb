Imports LanveTixPlugin.DemoComplexDraw

''' <summary>
''' The plugin's option, combo and element ids all begin with plugin.pluginId.
''' </summary>
Public Class ComplexDrawTests

    <Fact>
    Public Sub P4_OptionsCombosElementOptionsAndDefaults()
        Dim plugin As New PluginClass
        Dim host = Drive(plugin)
        Dim id = plugin.pluginId
        ' Each option-list entry is [type, label, option key]. Host.Load matches settings against
        ' index 2.
        Assert.Equal(New Object() {"ColorRGB", "Line Color", "lineColor"}, CType(plugin.PluginOptions(Nothing)(2), ArrayList).ToArray())
        ' The lineColor option default is the string "65535", whereas the square element's
        ' squareColor default checked below is the integer 65535.
        Assert.Equal(New Object() {"celsius", "for demo purposes", "65535"}, New Object() {host.PluginOptions(plugin.Name)("unit"), host.PluginOptions(plugin.Name)("note"), host.PluginOptions(plugin.Name)("lineColor")})
        Assert.Equal(4, CType(plugin.ComboBoxes()(id & "lineDirection"), Hashtable).Count)
        Assert.Equal(2, CType(plugin.ComboBoxes()(id & "unit"), Hashtable).Count)
        ' Index 0 of a field entry holds the combo key, here the pluginId-prefixed lineDirection
        ' combo with its four choices. The temp element has no fields at all.
        Assert.Equal(id & "lineDirection", plugin.CreateOptions(id & "line", Nothing)(0)(0))
        Assert.Equal("squareColor", plugin.CreateOptions(id & "square", Nothing)(0)(2))
        Assert.Equal("text", plugin.LCDSys2_CreateOptions(id & "text", Nothing)(0)(2))
        Assert.Empty(plugin.CreateOptions(id & "temp", Nothing))
        Assert.Equal("right", host.Elements(id & "line")("lineDirection"))
        Assert.Equal(65535, host.Elements(id & "square")("squareColor"))
        Assert.Equal("a text", host.Elements(id & "text")("text"))
    End Sub

    <Fact>
    Public Sub P5_FiveElementsWithHostDrawnValues()
        Dim plugin As New PluginClass
        Dim host = Drive(plugin)
        Assert.Equal(5, host.Elements.Count)
        host.Tick(plugin, 1)
        Assert.Equal(50, host.Stores("GLOBAL_CachedValues")(plugin.pluginId & "temp"))
        Assert.Equal(55, host.Stores("GLOBAL_CachedValues")(plugin.pluginId & "usage"))
        ' Host.Tick prints a "display" line only when SensorHasCustomDraw is true, so temp is a
        ' value the host draws itself.
        Assert.DoesNotContain(host.Printed.Cast(Of String)(), Function(line) line.StartsWith("display " & plugin.pluginId & "temp"))
    End Sub

    <Fact>
    Public Sub P6_LineSquareAndTextDrawnThroughTheHost()
        Dim plugin As New PluginClass
        ' lineColor names a plugin option, so it replaces that option's value. The other keys are
        ' copied into every element's data. For x=100, y=40, width=30, height=20, the line goes
        ' from 100;40 to 130;40 with 2016 on each point, and the rectangle spans 100;40 to 130;60.
        Dim host = Drive(plugin, "lineColor=2016", "x=100", "y=40", "width=30", "height=20")
        host.Tick(plugin, 1)
        Dim printed = host.Printed.Cast(Of String)()
        Assert.Contains("draw lines [[100, 40, 2016], [130, 40, 2016]] joined=True color=-1", printed)
        Assert.Contains("draw rectangle 100;40 130;60 color=65535 lineWidth=1 style=0", printed)
        Assert.Contains(printed, Function(line) line.StartsWith("draw text 100;40 ""a text"" width=30") And line.Contains("font=Arial_20px.bin"))
    End Sub

    <Theory>
    <InlineData("left", 0, 300)>
    <InlineData("right", 470, 300)>
    <InlineData("top", 450, 280)>
    <InlineData("bottom", 450, 320)>
    <InlineData("sideways", 450, 300)>
    Public Sub LineEndFollowsTheDirectionClampedToThePanel(ByVal direction As String, ByVal endX As Integer, ByVal endY As Integer)
        Dim plugin As New PluginClass
        ' Worked ends from the start point 450;300: left gives 450-500 = -50, clamped to 0; right
        ' gives 450+20 = 470; top gives 300-20 = 280. Bottom would reach 300+50 = 350 but ends at
        ' 320. An unknown direction leaves the end on the start point.
        Dim host = Drive(plugin, "x=450", "y=300", "width=" & If(direction = "left", "500", "20"), "height=" & If(direction = "top", "20", "50"), "lineDirection=" & direction)
        host.Tick(plugin, 1)
        Assert.Contains("draw lines [[450, 300, 65535], [" & endX & ", " & endY & ", 65535]] joined=True color=-1", host.Printed.Cast(Of String)())
    End Sub

End Class
