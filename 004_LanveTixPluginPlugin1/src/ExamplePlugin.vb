''' <summary>
''' Implements the host's plugin interface for one sample sensor, "PLUG.number", which draws a
''' wrapping counter and some shapes on an LCD. The host must call Initialize first, because
''' DisplayOnLCD, LCDSys2_DisplayOnLCD and the error path of CallBacks use the stored host object.
''' Option data passes through several methods. PluginOptionsDefault and PluginOptions define the
''' plugin-wide "timeout". ComboBoxes defines a combo that CreateOptions refers to.
''' SetDefaultOptions fills the per-element table that the display methods later read, such as
''' "maxnum". Both display paths share the testvar counter, so calls through either path advance the
''' same value.
''' </summary>
Public Class ExamplePlugin
    Implements LanveTixPlugin.Interfaces.IPlugin

    ''' <summary>
    ''' Incremented before it is drawn, so the first value displayed is 2, not 1.
    ''' </summary>
    Public testvar As Integer = 1 '<- variable for example plugin
    ''' <summary>
    ''' Nothing until Initialize runs; every host call in this class goes through it.
    ''' </summary>
    Dim objHost As LanveTixPlugin.Interfaces.IHost
    ''' <summary>
    ''' Returned by Name and also used in DisplayOnLCD as the key into the host's pluginOptions
    ''' table, so changing it changes that lookup.
    ''' </summary>
    Public PluginName As String = "LanveTix Example Plugin 1"

    Public Sub Initialize(ByVal Host As LanveTixPlugin.Interfaces.IHost) Implements LanveTixPlugin.Interfaces.IPlugin.Initialize
        objHost = Host
    End Sub

    ReadOnly Property Name() As String Implements LanveTixPlugin.Interfaces.IPlugin.Name
        Get
            Return PluginName
        End Get
    End Property

    ReadOnly Property Display() As String Implements LanveTixPlugin.Interfaces.IPlugin.Display
        Get
            Return "lcdsys"
        End Get
    End Property

    ReadOnly Property Description() As String Implements LanveTixPlugin.Interfaces.IPlugin.Description
        Get
            Return "Example plugin"
        End Get
    End Property

    ''' <summary>
    ''' Builds a table with a single "value" entry that depends on which callback name the host
    ''' passes in.
    ''' </summary>
    Public Function CallBacks(ByVal method As String) As System.Collections.Hashtable Implements LanveTixPlugin.Interfaces.IPlugin.CallBacks
        Try
            Dim callBackObject As New System.Collections.Hashtable

            ' every item of the callBackObject is returned to the host
            ' with the callback method name as key and the hashtable as value

            Dim defaultValue As Integer = 0

            ' Both named callbacks keep the value 0, and any other method string gets 123; for
            ' example, "foo" yields a table with "value" set to 123.
            If method = "willrequestvalues" Then
            ElseIf method = "willrequestdisplay" Then
            Else
                defaultValue = 123
            End If
            callBackObject("value") = defaultValue

            ' The return value is assigned only here, so if an exception is caught the function
            ' returns Nothing.
            CallBacks = callBackObject
        Catch e As Exception
            objHost.DebugMessage("Error grabbing action : " & method)
        End Try
    End Function

    Public Function ComboBoxes() As System.Collections.Hashtable Implements LanveTixPlugin.Interfaces.IPlugin.ComboBoxes
        Dim pluginOptions As New System.Collections.Hashtable

        Dim pluginOptions_custom_combo_1 As New System.Collections.Hashtable
        pluginOptions_custom_combo_1.Add("op1", "My Option 1")
        pluginOptions_custom_combo_1.Add("op2", "My Option 2")
        ' The key "PLUG.optioncustom1" is reused as a field type in CreateOptions, so the two
        ' strings must stay identical; the inner table maps stored values to the labels shown.
        pluginOptions.Add("PLUG.optioncustom1", pluginOptions_custom_combo_1)

        ' PLUG refers to the very standard PLUG: sensor

        Return pluginOptions
    End Function

    '-------------------------------------------------------------
    'LCD SYS

    Public Function ComboBoxes_LCDSys() As System.Collections.Hashtable
        ' No combo boxes are defined for the LCDSys path, so an empty table is returned.
        Dim pluginOptions As New System.Collections.Hashtable
        Return pluginOptions
    End Function

    Public Function AvailableSensors(ByVal pluginOptions As System.Collections.Hashtable) As System.Collections.Generic.Dictionary(Of String, String) Implements LanveTixPlugin.Interfaces.IPlugin.AvailableSensors
        'LcdSYS and Lcd4Linux
        Dim availableSensorsList As New System.Collections.Generic.Dictionary(Of String, String)
        ' The key "PLUG.number" is the sensor id that CreateOptions, SetDefaultOptions and both
        ' display methods compare against; the value is its label. pluginOptions is not read.
        availableSensorsList.Add("PLUG.number", "All features")

        Return availableSensorsList
    End Function

    Public Function LCDSys2_AvailableSensors(ByVal pluginOptions As System.Collections.Hashtable) As System.Collections.Generic.Dictionary(Of String, String) Implements LanveTixPlugin.Interfaces.IPlugin.LCDSys2_AvailableSensors
        ' The LCDSys2 path offers exactly the same sensor list.
        Return AvailableSensors(pluginOptions)
    End Function

    Public Function SensorHasCustomDraw(ByVal sensor_name As String) As Boolean Implements LanveTixPlugin.Interfaces.IPlugin.SensorHasCustomDraw
        ' Returns True whatever sensor name is passed.
        Return True
    End Function

    Public Function PluginOptionsDefault() As System.Collections.Hashtable Implements LanveTixPlugin.Interfaces.IPlugin.PluginOptionsDefault
        Dim pluginOptionsDefaultTable As New System.Collections.Hashtable
        ' Supplies the default for the "timeout" key that PluginOptions exposes as a text field
        ' and DisplayOnLCD logs.
        pluginOptionsDefaultTable("timeout") = 5
        Return pluginOptionsDefaultTable
    End Function

    Public Function PluginOptions(ByVal pluginCurrentOptions As System.Collections.Hashtable) As System.Collections.Hashtable Implements LanveTixPlugin.Interfaces.IPlugin.PluginOptions
        ' Each entry is keyed by an integer index and holds {field type, label, option key};
        ' pluginCurrentOptions is not consulted.
        Dim options As New System.Collections.Hashtable

        ' You could use the pluginCurrentOptions from a saved overlay
        ' file to check for key data to combo boxes to use on some
        ' options.

        options.Add(0, New ArrayList(New String() {"Text", "Plugin Timeout", "timeout"}))

        Return options
    End Function

    Public Function CreateOptions(ByVal sensorId As String, ByVal elementData As System.Collections.Hashtable) As System.Collections.Hashtable Implements LanveTixPlugin.Interfaces.IPlugin.CreateOptions

        Dim opFields As New System.Collections.Hashtable

        If sensorId = "PLUG.number" Then
            ' Each row is {field type, label, elementData key, help text}. Row 3 uses the custom
            ' combo key from ComboBoxes as its type, and any other sensor id gets an empty table.
            opFields.Add(0, New ArrayList(New String() {"Text", "Max Number", "maxnum", "help #1"}))
            opFields.Add(1, New ArrayList(New String() {"Text", "Width", "width", "help #2"}))
            opFields.Add(2, New ArrayList(New String() {"ComboYesNo", "Test Option", "testoption", "help #3"}))
            opFields.Add(3, New ArrayList(New String() {"PLUG.optioncustom1", "Custom combo", "testoptionCombo", "help #4"}))
        End If

        Return opFields
    End Function

    Public Function LCDSys2_CreateOptions(ByVal sensorId As String, ByVal elementData As System.Collections.Hashtable) As System.Collections.Hashtable Implements LanveTixPlugin.Interfaces.IPlugin.LCDSys2_CreateOptions
        Return New System.Collections.Hashtable
    End Function

    Public Function SetDefaultOptions(ByVal sensorId As String, ByVal elementData As System.Collections.Hashtable) As System.Collections.Hashtable Implements LanveTixPlugin.Interfaces.IPlugin.SetDefaultOptions

        ' just for fun we'll set a couple options with their defaults set

        If sensorId = "PLUG.number" Then
            ' Writes into the caller's table and returns that same instance; maxnum 5 is the wrap
            ' limit that the display methods use.
            elementData("width") = 100
            elementData("height") = 41

            'setdefaultoptions is a good place to define default values for PLUGIN specific custom fields
            elementData("maxnum") = 5
        Else
            ' Other sensors get a 50 by 50 size and no maxnum.
            elementData("width") = 50
            elementData("height") = 50
        End If

        Return elementData
    End Function

    Public Function DisplayOnLCD(ByVal sensorId As String, ByVal elementData As System.Collections.Hashtable, ByVal pluginOptions As System.Collections.Hashtable, ByVal cacheRuns As Integer) As ArrayList Implements LanveTixPlugin.Interfaces.IPlugin.DisplayOnLCD
        'cacheRuns = number of times DisplayOnLCD has been called by the host, which resets it every cacheMax poller times

        Dim cachedValues As System.Collections.Hashtable = objHost.AccessHost("retrieve", "GLOBAL_CachedValues", "", "")
        ' Here the whole cache table is read with an empty key; below, a single entry is read by
        ' passing "[ping]" as the key.
        If cachedValues.ContainsKey("[ping]") Then objHost.DebugMessage("Our plugin has access to the Latest-Latency report, which is: " & cachedValues("[ping]"))

        Dim pingValue As Object = objHost.AccessHost("retrieve", "GLOBAL_CachedValues", "[ping]", "")
        If pingValue IsNot Nothing Then objHost.DebugMessage("Our plugin has access to the Latest-Latency report without grabing all the sensors, which is: " & pingValue)

        Dim personalVariable As Integer
        personalVariable = objHost.AccessHost("retrieve", "LCDSys_Cache", "this_is_my_personal_variable", "")

        Dim cacheMax As Integer
        cacheMax = objHost.AccessHost("retrieve", "LCDSys_Vars", "Settings_Cache_Max", "")

        Dim cacheReset As Integer
        ' For example, with Settings_Cache_Max 10 and cacheRuns 3, the message reports a reset in
        ' 7 runs.
        cacheReset = cacheMax - cacheRuns

        ' The set call below stores 123, so later runs read 123 here until the host resets its
        ' cache.
        objHost.DebugMessage("My personal variable is " & personalVariable & " and will get reset in " & cacheReset & " runs")

        ' You can set a new value to it everytime it runs this plugin with the code below 
        objHost.AccessHost("set", "LCDSys_Cache", "this_is_my_personal_variable", 123)

        If sensorId = "PLUG.number" Then
            'recover x and y
            Dim x = elementData("x")
            Dim y = elementData("y")

            testvar = testvar + 1
            ' With maxnum 5, successive calls show 2, 3, 4, 5; then 6 exceeds 5, so 0 is shown,
            ' and after that 1.
            If testvar > elementData("maxnum") Then testvar = 0

            'Original way
            Dim sensorVirtLCD As New ArrayList
            ' The returned list is a sequence of commands; each is an ArrayList whose first item
            ' names the operation and whose remaining items are its arguments, with "wait" entries
            ' placed between drawing steps.
            sensorVirtLCD.Add(New ArrayList(New Object() {"text", x, y, "Test Number " & testvar, 0, False, False, 0, 0}))
            ' lets try with the square font
            sensorVirtLCD.Add(New ArrayList(New Object() {"text_square", "Square Font", 0, 50, 10, 20, 3, convertcolorto16bit(153, 23, 36)}))
            sensorVirtLCD.Add(New ArrayList(New Object() {"wait", 10}))
            ' new test with transparent text
            sensorVirtLCD.Add(New ArrayList(New Object() {"text_image", 0, 100, "12345", 3}))
            sensorVirtLCD.Add(New ArrayList(New Object() {"wait", 10}))
            ' new test with image drawing
            sensorVirtLCD.Add(New ArrayList(New Object() {"image", 0, 130, 164}))
            sensorVirtLCD.Add(New ArrayList(New Object() {"wait", 10}))

            Dim sensorAry As New ArrayList
            ' Each point of the line is an {x, y} pair.
            sensorAry.Add(New ArrayList(New Integer() {250, 10}))
            sensorAry.Add(New ArrayList(New Integer() {260, 30}))
            sensorVirtLCD.Add(New ArrayList(New Object() {"draw_lines", sensorAry, convertcolorto16bit(27, 160, 232)}))
            sensorVirtLCD.Add(New ArrayList(New Object() {"wait", 20}))
            sensorVirtLCD.Add(New ArrayList(New Object() {"draw_rectangle", 200, 50, 250, 80, 1, convertcolorto16bit(253, 23, 36)}))
            sensorVirtLCD.Add(New ArrayList(New Object() {"wait", 10}))
            sensorVirtLCD.Add(New ArrayList(New Object() {"fill_rectangle", 200, 100, 250, 150, convertcolorto16bit(219, 214, 70)}))
            sensorVirtLCD.Add(New ArrayList(New Object() {"wait", 20}))

            ' Expects pluginOptions to hold a nested table under this plugin's name; if "timeout"
            ' was never set, PluginOptionsDefault's value of 5 is the intended one.
            sensorVirtLCD.Add(New ArrayList(New Object() {"log", "My plugin option is: " & pluginOptions(PluginName)("timeout")}))

            Return sensorVirtLCD
        End If

        ' Sensors other than "PLUG.number" produce an empty command list.
        Return New ArrayList
    End Function

    Public Function LCDSys2_DisplayOnLCD(ByVal sensorId As String, ByVal elementData As System.Collections.Hashtable, ByVal pluginOptions As System.Collections.Hashtable, ByVal cacheRuns As Integer) As ArrayList Implements LanveTixPlugin.Interfaces.IPlugin.LCDSys2_DisplayOnLCD
        'completely new way of displaying stuff using the KISS principle
        If sensorId = "PLUG.number" Then
            'recover x and y
            Dim x = elementData("x")
            Dim y = elementData("y")

            testvar = testvar + 1
            If testvar > elementData("maxnum") Then testvar = 0

            ' This path draws by calling the host directly instead of returning commands, and it
            ' returns an empty list for every sensor; 65535 sets all 16 bits, which is white in
            ' the 5-6-5 layout used by convertcolorto16bit.
            objHost.LCDSys2_Draw_Text_Font(x, y, "Test number" & testvar, 100, 65535, 0, "Arial_20px.bin", 0, 0, "", 0)

            objHost.LCDSys2_Draw_Icon(0, 130, "weather_cloudy_night_02.png")

            Dim sensorAry As New ArrayList
            ' Unlike the point list in DisplayOnLCD, each point here carries a third value.
            sensorAry.Add(New ArrayList(New Integer() {250, 10, 65535}))
            sensorAry.Add(New ArrayList(New Integer() {260, 30, 2990}))
            objHost.LCDSys2_Draw_Lines(sensorAry, True, convertcolorto16bit(27, 160, 232))
            ' Uses the same coordinates as the draw_rectangle and fill_rectangle commands in
            ' DisplayOnLCD.
            objHost.LCDSys2_Draw_Rectangle(200, 50, 250, 80, convertcolorto16bit(253, 23, 36), 1, 0)
            objHost.LCDSys2_Draw_Rectangle(200, 100, 250, 150, convertcolorto16bit(219, 214, 70), 0, 0)

        End If

        Return New ArrayList
    End Function

    '-------------------------------------------------------------
    'LCD4Linux
    Function convertcolorto16bit(ByVal cr, ByVal cg, ByVal cb)
        'convert 24 bit rgb to 16 bit color (65536 colors)
        Dim sr, sg, sb As Double
        Dim colorcompress As Integer
        ' Scales each 0 to 255 channel down to 5, 6 and 5 bits. For (153, 23, 36), red is 19.125
        ' and floors to 19, green is 5.75 and floors to 5, and blue is 4.5 and floors to 4.
        sr = (cr / 256) * 32
        sg = (cg / 256) * 64
        sb = (cb / 256) * 32
        sr = Math.Floor(sr)
        sg = Math.Floor(sg)
        sb = Math.Floor(sb)
        ' Red goes in bits 11 to 15, green in bits 5 to 10 and blue in bits 0 to 4. Addition works
        ' like a bitwise Or only while each channel is 0 to 255, so the fields do not overlap: 19
        ' << 11 = 38912, plus 5 << 5 = 160, plus 4 gives 39076.
        colorcompress = (CInt(sr) << 11)
        colorcompress += (CInt(sg) << 5)
        colorcompress += CInt(sb)
        Return colorcompress
    End Function

End Class
