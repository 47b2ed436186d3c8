' Implements the host's plugin interface for a demo that offers five display elements: two whose
' values the host draws and three that the plugin draws itself. The host gets the plugin-wide
' options and combo lists, lists the elements, and asks for each element's options and defaults.
' It then calls SensorHasCustomDraw to choose the drawing path. Values flow from CallBacks into
' InternalGatherSensorsValues, which reads the unit option back through the host, while custom
' elements are drawn in LCDSys2_DisplayOnLCD through host drawing calls. Initialize must run
' first, because most methods use the stored host.
Imports System.Collections.Generic
Imports LanveTixPlugin.Interfaces

Public Class PluginClass
    Implements IPlugin
    ''' <summary>
    ''' Set only by Initialize; every method that logs, reads options or draws goes through this
    ''' reference.
    ''' </summary>
    Dim objHost As IHost
    Public testvar As Integer = 1
    ''' <summary>
    ''' Prefixes every sensor key and combo key, and every sensor comparison below uses the same
    ''' prefix, so changing it changes every key this class produces and accepts.
    ''' </summary>
    Public pluginId As String = "uniquePluginID#123553."
    ''' <summary>
    ''' Also used as the key into the pluginOptions passed to LCDSys2_DisplayOnLCD and in the
    ''' AccessHost lookup, so renaming it changes where the plugin's own options are found.
    ''' </summary>
    Public pluginName As String = "LanveTix Example Plugin: Complex Draw"
    Public Helper As New Helper
    Public Sub Initialize(Host As IHost) Implements IPlugin.Initialize
        objHost = Host
    End Sub

    Public ReadOnly Property Name As String Implements IPlugin.Name
        Get
            Return pluginName
        End Get
    End Property

    Public ReadOnly Property Display As String Implements IPlugin.Display
        Get
            Return "lcdsys"
        End Get
    End Property

    Public ReadOnly Property Description As String Implements IPlugin.Description
        Get
            Return "This plugin performs a complex draw (drawing ourselves) as well as keeping the simple draw of the previous example (lanvetix drawing those)."

        End Get
    End Property

    ''' <summary>
    ''' Each combo key is pluginId plus a name, and an option whose type is that same key shows this
    ''' list; for example, pluginId &amp; "unit" offers celsius or fahrenheit. Hashtable.Add throws
    ''' on a duplicate key.
    ''' </summary>
    Public Function ComboBoxes() As Hashtable Implements IPlugin.ComboBoxes
        Dim comboOptions As New Hashtable
        Dim directionOptions As Hashtable

        Dim unitOptions As New Hashtable
        unitOptions.Add("celsius", "Celsius Unit")
        unitOptions.Add("fahrenheit", "Fahrenheit Unit")
        comboOptions.Add(pluginId & "unit", unitOptions)

        directionOptions = New Hashtable
        directionOptions.Add("left", "To the Left")
        directionOptions.Add("right", "To the Right")
        directionOptions.Add("top", "To the Top")
        directionOptions.Add("bottom", "To the Bottom")
        comboOptions.Add(pluginId & "lineDirection", directionOptions)

        Return comboOptions

    End Function

    ''' <summary>
    ''' Entries are keyed by display index, and each holds the [type, label, storeName] list from
    ''' Helper. The store name "unit" is the key that AvailableSensors and
    ''' InternalGatherSensorsValues read; pluginCurrentOptions is not consulted.
    ''' </summary>
    Function PluginOptions(pluginCurrentOptions As Hashtable) As Hashtable Implements IPlugin.PluginOptions
        Dim options As New Hashtable

        options.Add(0, Helper.addPluginOption("Text", "A note", "note"))
        options.Add(1, Helper.addPluginOption(pluginId & "unit", "Type of unit to use", "unit"))
        options.Add(2, Helper.addPluginOption("ColorRGB", "Line Color", "lineColor"))

        Return options

    End Function

    ''' <summary>
    ''' Keys match the store names from PluginOptions; lineColor is a string here, while the
    ''' square's default color in SetDefaultOptions is an integer.
    ''' </summary>
    Function PluginOptionsDefault() As Hashtable Implements IPlugin.PluginOptionsDefault
        Dim defaults As New Hashtable

        defaults("unit") = "celsius"
        defaults("note") = "for demo purposes"
        defaults("lineColor") = "65535"

        Return defaults
    End Function

    Public Function AvailableSensors(pluginOptions As Hashtable) As Generic.Dictionary(Of String, String) Implements IPlugin.AvailableSensors
        objHost.DebugMessage("DemoPlugin - Listing the plugin elements available")
        ' If "unit" is absent, the concatenation below treats it as empty and the label reads
        ' "Temperature (in )".
        Dim unit As String = pluginOptions("unit")
        Dim sensor As New Generic.Dictionary(Of String, String)

        sensor.Add(pluginId & "temp", "Temperature (in " & unit & ")")
        sensor.Add(pluginId & "usage", "Usage")
        sensor.Add(pluginId & "line", "Line")
        sensor.Add(pluginId & "square", "Square")
        sensor.Add(pluginId & "text", "A random text")

        Return sensor

    End Function

    Public Function LCDSys2_AvailableSensors(pluginOptions As Hashtable) As Generic.Dictionary(Of String, String) Implements IPlugin.LCDSys2_AvailableSensors
        Return AvailableSensors(pluginOptions)
    End Function

    ''' <summary>
    ''' Only temp and usage return False and keep the host's drawing; every other name, including
    ''' unknown ones, returns True and goes to LCDSys2_DisplayOnLCD.
    ''' </summary>
    Public Function SensorHasCustomDraw(sensor_name As String) As Boolean Implements IPlugin.SensorHasCustomDraw
        If sensor_name = pluginId & "temp" Or sensor_name = pluginId & "usage" Then
            Return False
        End If

        Return True

    End Function

    Public Function CreateOptions(sensor_name As String, elementData As Hashtable) As Hashtable Implements IPlugin.CreateOptions
        Dim options As New Hashtable

        ' The host-drawn sensors and any unknown name get an empty table; elementData is not used.
        If sensor_name = pluginId & "temp" Or sensor_name = pluginId & "usage" Then
            'the engine's default drawing is used (for colors/images/strings)
        ElseIf sensor_name = pluginId & "line" Then
            ' The type reuses the combo key from ComboBoxes, so the stored value is left, right,
            ' top or bottom, and LCDSys2_DisplayOnLCD matches these literally.
            options.Add(0, Helper.addPluginOption(pluginId & "lineDirection", "Line Direction", "lineDirection"))
            options.Add(1, Helper.addPluginOption("Numeric|1|300", "Line Width", "lineWidth"))
        ElseIf sensor_name = pluginId & "square" Then
            options.Add(0, Helper.addPluginOption("ColorRGB", "The Color", "squareColor"))
            options.Add(1, Helper.addPluginOption("Numeric|1|480", "Width", "width"))
            options.Add(2, Helper.addPluginOption("Numeric|1|320", "height", "height"))
        ElseIf sensor_name = pluginId & "text" Then
            options.Add(0, Helper.addPluginOption("Text", "A text", "text"))
            options.Add(1, Helper.addPluginOption("Numeric|1|480", "Width", "width"))
            options.Add(2, Helper.addPluginOption("Numeric|1|320", "height", "height"))
        End If

        Return options

    End Function

    Public Function LCDSys2_CreateOptions(sensor_name As String, elementData As Hashtable) As Hashtable Implements IPlugin.LCDSys2_CreateOptions
        Return CreateOptions(sensor_name, elementData)
    End Function

    ''' <summary>
    ''' Writes defaults into the element's own table and returns that same table; usage and unknown
    ''' ids pass through unchanged. Keys match the store names from CreateOptions.
    ''' </summary>
    Public Function SetDefaultOptions(sensorId As String, elementData As Hashtable) As Hashtable Implements IPlugin.SetDefaultOptions
        objHost.DebugMessage("DemoPlugin - Added plugin element: " & sensorId & " to the display screen")

        If sensorId = pluginId & "temp" Then
            elementData("width") = 100
            elementData("height") = 41
            elementData("maxnum") = 5
        ElseIf sensorId = pluginId & "line" Then
            elementData("lineDirection") = "right"
            elementData("lineWidth") = 1
            elementData("width") = 50
            elementData("height") = 50
        ElseIf sensorId = pluginId & "square" Then
            elementData("squareColor") = 65535
            elementData("width") = 50
            elementData("height") = 50
        ElseIf sensorId = pluginId & "text" Then
            elementData("text") = "a text"
            elementData("width") = 50
            elementData("height") = 50
        End If
        Return elementData

    End Function

    ''' <summary>
    ''' method is either a sensor key or "willrequestvalues", which yields 0. If the lookup or
    ''' conversion throws, the error is logged and the returned table has no "value" key.
    ''' </summary>
    Public Function CallBacks(method As String) As Hashtable Implements IPlugin.CallBacks
        Dim callbackResult As New Hashtable
        Try
            Dim value As Integer = 0
            If method = "willrequestvalues" Then
                'nothing
                'here you start a diverse set of registered callbacks for the tick() event of lanvetix
                'you should refer to the documentation of plugins to understand the context callbacks should be used
            Else
                ' The string result is converted, so temp in celsius gives "50" and then 50.
                value = CInt(InternalGatherSensorsValues(method))
            End If
            callbackResult("value") = value
        Catch ex As Exception
            objHost.DebugMessage("Error grabbing action : " & method)
        End Try
        Return callbackResult

    End Function

    Public Function DisplayOnLCD(sensorId As String, elementData As Hashtable, pluginOptions As Hashtable, cacheRuns As Integer) As ArrayList Implements IPlugin.DisplayOnLCD
        'no lanvetix drawing is managed at all in this example
        Return New ArrayList
    End Function

    Public Function LCDSys2_DisplayOnLCD(sensor_name As String, elementData As Hashtable, pluginOptions As Hashtable, cacheRuns As Integer) As ArrayList Implements IPlugin.LCDSys2_DisplayOnLCD
        ' The plugin's own options are nested under pluginName, and the line branch reads
        ' lineColor from this nested table.
        Dim pluginOptionsPluginPart As Hashtable = pluginOptions(pluginName)

        If sensor_name = pluginId & "line" Then
            Dim linePoints As New ArrayList
            'Draw the line from the origin
            linePoints.Add(Helper.lcd2_addLine(elementData("x"), elementData("y"), pluginOptionsPluginPart("lineColor")))
            'draw the line to the destination, based on the direction, with the defined width
            Dim dest_x As Integer = elementData("x")
            Dim dest_y As Integer = elementData("y")
            ' Example: with x=100 and width=50, "left" gives dest_x 50 and "right" gives 150; an
            ' unrecognised direction leaves the end point on the origin.
            If elementData("lineDirection") = "left" Then
                dest_x = CInt(elementData("x")) - CInt(elementData("width"))
            ElseIf elementData("lineDirection") = "right" Then
                dest_x = CInt(elementData("x")) + CInt(elementData("width"))
            ElseIf elementData("lineDirection") = "top" Then
                dest_y = CInt(elementData("y")) - CInt(elementData("height"))
            ElseIf elementData("lineDirection") = "bottom" Then
                dest_y = CInt(elementData("y")) + CInt(elementData("height"))
            End If
            ' Only the end point is clamped to 0..480 by 0..320, so x=460, width 50 and "right"
            ' gives 510, which becomes 480; the origin is passed through unchanged.
            If dest_x < 0 Then
                dest_x = 0
            End If
            If dest_x > 480 Then
                dest_x = 480
            End If
            If dest_y > 320 Then
                dest_y = 320
            End If
            If dest_y < 0 Then
                dest_y = 0
            End If
            linePoints.Add(Helper.lcd2_addLine(dest_x, dest_y, pluginOptionsPluginPart("lineColor")))
            objHost.DebugMessage("DemoPlugin - Drawing line from " & elementData("x") & ";" & elementData("y") & " to " & dest_x & ";" & dest_y & " -- elementW: " & elementData("width") & " --elementH: " & elementData("height") & " and color: " & pluginOptionsPluginPart("lineColor") & " and direction: " & elementData("lineDirection"))
            ' The two collected points, origin then destination, are handed to the host in a
            ' single call.
            objHost.LCDSys2_Draw_Lines(linePoints, True, -1)
        ElseIf sensor_name = pluginId & "square" Then
            ' The corners are (x, y) and (x+width, y+height), so x=10 with width 50 gives a right
            ' edge of 60; unlike the line, nothing is clamped.
            objHost.LCDSys2_Draw_Rectangle(elementData("x"), elementData("y"), CInt(elementData("x")) + CInt(elementData("width")), CInt(elementData("y")) + CInt(elementData("height")), elementData("squareColor"), 1, 0)
        ElseIf sensor_name = pluginId & "text" Then
            ' The color and font file are fixed here rather than read from the element's options;
            ' only the position, text and width vary.
            objHost.LCDSys2_Draw_Text_Font(elementData("x"), elementData("y"), elementData("text"), elementData("width"), 65535, 0, "Arial_20px.bin", 0, 0, "", 0)
        End If
        Return New ArrayList

    End Function

    ''' <summary>
    ''' Integer results are returned through a String return type and converted by VB. Any unit
    ''' other than "celsius", including an empty one, gives 102 for temp, and unknown names give
    ''' "0".
    ''' </summary>
    Public Function InternalGatherSensorsValues(sensorName As String) As String

        Dim unit As String = objHost.AccessHost("plugin_options", pluginName, "unit", "")
        If sensorName = pluginId & "temp" Then
            If unit = "celsius" Then
                Return 50
            Else
                Return 102
            End If
        ElseIf sensorName = pluginId & "usage" Then
            Return 55
        End If

        Return 0


    End Function
End Class
