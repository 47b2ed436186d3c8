Imports LanveTixPlugin.Plugin1

''' <summary>
''' Element ids here use the PLUG. prefix.
''' </summary>
Public Class ExamplePluginTests

    <Fact>
    Public Sub P7_OptionsComboElementFieldsDefaultsAndValues()
        Dim plugin As New ExamplePlugin
        Dim host = Drive(plugin)
        Assert.Equal(New Object() {"Text", "Plugin Timeout", "timeout"}, CType(plugin.PluginOptions(Nothing)(0), ArrayList).ToArray())
        Assert.Equal(5, host.PluginOptions(plugin.Name)("timeout"))
        Assert.Equal("My Option 2", plugin.ComboBoxes()("PLUG.optioncustom1")("op2"))
        Dim fields = plugin.CreateOptions("PLUG.number", Nothing)
        ' Index 2 of each field entry is the element-data key it edits. The fourth field is a
        ' combo, so its index 0 names the combo table.
        Assert.Equal(New Object() {"maxnum", "width", "testoption", "testoptionCombo"}, New Object() {fields(0)(2), fields(1)(2), fields(2)(2), fields(3)(2)})
        Assert.Equal("PLUG.optioncustom1", fields(3)(0))
        ' These defaults come from SetDefaultOptions; width 100 also shows up as width=100 in the
        ' LCDSys2 text draw.
        Assert.Equal(New Object() {100, 41, 5}, New Object() {host.Elements("PLUG.number")("width"), host.Elements("PLUG.number")("height"), host.Elements("PLUG.number")("maxnum")})
        Assert.Equal(0, plugin.CallBacks("willrequestvalues")("value"))
        Assert.Equal(0, plugin.CallBacks("willrequestdisplay")("value"))
        host.Tick(plugin, 1)
        Assert.Equal(123, host.Stores("GLOBAL_CachedValues")("PLUG.number"))
    End Sub

    <Fact>
    Public Sub P8_CommandListAndTheHostCaches()
        Dim plugin As New ExamplePlugin
        ' timeout is a plugin option, so 9 replaces its default of 5. It appears in the log
        ' command and as the reset countdown, which drops from 9 to 8 between the two ticks.
        Dim host = Drive(plugin, "timeout=9")
        ' "[ping]" is put into GLOBAL_CachedValues before any tick. The plugin reads it once
        ' through the whole store (an empty key) and once by its key, which gives the two latency
        ' lines.
        host.Stores("GLOBAL_CachedValues")("[ping]") = 12
        host.Tick(plugin, 1)
        host.Tick(plugin, 2)
        Dim printed = host.Printed.Cast(Of String)()
        ' This is DisplayOnLCD's returned command list as Host.Describe prints it, nested lists
        ' included. 39076 is convertcolorto16bit(153, 23, 36).
        Assert.Contains("display PLUG.number [[text, 10, 10, Test Number 2, 0, False, False, 0, 0], [text_square, Square Font, 0, 50, 10, 20, 3, 39076], [wait, 10], [text_image, 0, 100, 12345, 3], [wait, 10], [image, 0, 130, 164], [wait, 10], [draw_lines, [[250, 10], [260, 30]], 7453], [wait, 20], [draw_rectangle, 200, 50, 250, 80, 1, 63652], [wait, 10], [fill_rectangle, 200, 100, 250, 150, 57000], [wait, 20], [log, My plugin option is: 9]]", printed)
        Assert.Contains("debug: My personal variable is 0 and will get reset in 9 runs", printed)
        ' The personal variable is 0 on the first tick and 123 on the second, the value the
        ' element got in between.
        Assert.Contains("debug: My personal variable is 123 and will get reset in 8 runs", printed)
        Assert.Contains("debug: Our plugin has access to the Latest-Latency report, which is: 12", printed)
        Assert.Contains("debug: Our plugin has access to the Latest-Latency report without grabing all the sensors, which is: 12", printed)
    End Sub

    <Fact>
    Public Sub P9_LCDSys2DrawingThroughTheHost()
        Dim plugin As New ExamplePlugin
        Dim host = Drive(plugin)
        host.Tick(plugin, 1)
        Dim printed = host.Printed.Cast(Of String)()
        ' The LCDSys2 path draws through IHost directly. Its text reads "Test number3", whereas
        ' DisplayOnLCD's command list has "Test Number 2".
        Assert.Contains(printed, Function(line) line.StartsWith("draw text 10;10 ""Test number3"" width=100 color=65535") And line.Contains("font=Arial_20px.bin"))
        Assert.Contains("draw icon 0;130 weather_cloudy_night_02.png", printed)
        Assert.Contains("draw lines [[250, 10, 65535], [260, 30, 2990]] joined=True color=7453", printed)
        Assert.Contains("draw rectangle 200;50 250;80 color=63652 lineWidth=1 style=0", printed)
        Assert.Contains("draw rectangle 200;100 250;150 color=57000 lineWidth=0 style=0", printed)
    End Sub

    <Fact>
    Public Sub CounterWrapsToZeroPastMaxnumAcrossBothDrawPaths()
        Dim plugin As New ExamplePlugin
        Dim host = Drive(plugin, "maxnum=2")
        For run = 1 To 3
            host.Tick(plugin, run)
        Next
        ' Lines without a match give an empty group, which is filtered out, so only the counter
        ' values remain in print order.
        Dim numbers = host.Printed.Cast(Of String)().Select(Function(line) Text.RegularExpressions.Regex.Match(line, "Test [Nn]umber ?(\d+)").Groups(1).Value).Where(Function(number) number <> "")
        ' Each tick runs DisplayOnLCD and then LCDSys2_DisplayOnLCD, and both advance one shared
        ' counter by one. With maxnum=2 it runs 2, 0, 1, 2, 0, 1, wrapping to 0 after 2.
        Assert.Equal(New String() {"2", "0", "1", "2", "0", "1"}, numbers.ToArray())
    End Sub

    <Fact>
    Public Sub ColoursPackAsRGB565()
        Dim plugin As New ExamplePlugin
        Assert.Equal(65535, plugin.convertcolorto16bit(255, 255, 255))
        Assert.Equal(0, plugin.convertcolorto16bit(0, 0, 0))
        ' RGB565 keeps the top 5, 6 and 5 bits: (153>>3)<<11 = 38912, (23>>2)<<5 = 160, 36>>3 = 4,
        ' for a sum of 39076. White gives 63488+2016+31 = 65535.
        Assert.Equal(39076, plugin.convertcolorto16bit(153, 23, 36))
        Assert.Equal(31 << 11, plugin.convertcolorto16bit(255, 0, 0))
        Assert.Equal(63 << 5, plugin.convertcolorto16bit(0, 255, 0))
    End Sub

End Class
