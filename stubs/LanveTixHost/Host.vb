' STAND-IN: the LanveTix host program's part in running a plugin, and no more. It keeps the
' plugins' options and the host's stores, answers IHost, and drives a plugin the way LanveTix
' does: options, elements, then ticks of values and custom draws. The LCD is a device and is
' not rebuilt: every LCDSys2_Draw_* call prints what it would draw.
Imports LanveTixPlugin.Interfaces

Public Class Host
    Implements IHost

    ' Every plugin's option table, keyed by plugin name.
    Public PluginOptions As New Hashtable
    ' The host's stores, read and set through AccessHost.
    Public Stores As New Hashtable
    ' The elements on the screen: sensor id -> element data.
    Public Elements As New Dictionary(Of String, Hashtable)
    ' Every line printed, in order.
    Public Printed As New ArrayList

    Public Sub New()
        Stores("GLOBAL_CachedValues") = New Hashtable
        Stores("LCDSys_Cache") = New Hashtable
        Stores("LCDSys_Vars") = New Hashtable
        Stores("LCDSys_Vars")("Settings_Cache_Max") = 10
    End Sub

    Public Sub Print(ByVal text As String)
        Printed.Add(text)
        Console.WriteLine(text)
    End Sub

    Public Sub DebugMessage(ByVal message As String) Implements IHost.DebugMessage
        Print("debug: " & message)
    End Sub

    Public Function AccessHost(ByVal action As String, ByVal store As String, ByVal key As String, ByVal value As Object) As Object Implements IHost.AccessHost
        Select Case action
            Case "plugin_options"
                Dim options As Hashtable = PluginOptions(store)
                If options IsNot Nothing AndAlso options.ContainsKey(key) Then Return options(key)
                Return value
            Case "retrieve"
                If key = "" Then Return Stores(store)
                Return Stores(store)(key)
            Case "set"
                Stores(store)(key) = value
        End Select
        Return Nothing
    End Function

    Public Sub LCDSys2_Draw_Lines(ByVal points As ArrayList, ByVal joined As Boolean, ByVal color As Integer) Implements IHost.LCDSys2_Draw_Lines
        Print("draw lines " & Describe(points) & " joined=" & joined & " color=" & color)
    End Sub

    Public Sub LCDSys2_Draw_Rectangle(ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer, ByVal color As Integer, ByVal lineWidth As Integer, ByVal style As Integer) Implements IHost.LCDSys2_Draw_Rectangle
        Print("draw rectangle " & x1 & ";" & y1 & " " & x2 & ";" & y2 & " color=" & color & " lineWidth=" & lineWidth & " style=" & style)
    End Sub

    Public Sub LCDSys2_Draw_Text_Font(ByVal x As Integer, ByVal y As Integer, ByVal text As String, ByVal width As Integer, ByVal color As Integer, ByVal backColor As Integer, ByVal font As String, ByVal align As Integer, ByVal spacing As Integer, ByVal format As String, ByVal flags As Integer) Implements IHost.LCDSys2_Draw_Text_Font
        Print("draw text " & x & ";" & y & " """ & text & """ width=" & width & " color=" & color & " backColor=" & backColor & " font=" & font & " align=" & align & " spacing=" & spacing & " format=" & format & " flags=" & flags)
    End Sub

    Public Sub LCDSys2_Draw_Icon(ByVal x As Integer, ByVal y As Integer, ByVal icon As String) Implements IHost.LCDSys2_Draw_Icon
        Print("draw icon " & x & ";" & y & " " & icon)
    End Sub

    ''' <summary>Options start from the plugin's defaults; a setting named as one of its options overrides it and is used up.</summary>
    Public Sub Load(ByVal plugin As IPlugin, ByVal settings As Hashtable)
        plugin.Initialize(Me)
        Dim options As Hashtable = plugin.PluginOptionsDefault()
        Dim optionList As Hashtable = plugin.PluginOptions(options)
        For Each entry As ArrayList In optionList.Values
            If settings.ContainsKey(entry(2)) Then
                options(entry(2)) = settings(entry(2))
                settings.Remove(entry(2))
            End If
        Next
        PluginOptions(plugin.Name) = options
        Print("plugin " & plugin.Name & " (" & plugin.Display & "): " & plugin.Description)
        Print("options " & Describe(optionList))
        Print("option values " & Describe(options))
        Print("combos " & Describe(plugin.ComboBoxes()))
    End Sub

    ''' <summary>Each listed element is placed, gets the plugin's defaults, then the remaining settings.</summary>
    Public Sub AddElements(ByVal plugin As IPlugin, ByVal settings As Hashtable)
        Elements = New Dictionary(Of String, Hashtable)
        Print("lcdsys2 elements " & Describe(plugin.LCDSys2_AvailableSensors(PluginOptions(plugin.Name))))
        Dim sensors As Dictionary(Of String, String) = plugin.AvailableSensors(PluginOptions(plugin.Name))
        If sensors Is Nothing Then Return
        For Each sensor In sensors
            Dim elementData As New Hashtable
            elementData("x") = 10
            elementData("y") = 10 + 50 * Elements.Count
            plugin.SetDefaultOptions(sensor.Key, elementData)
            For Each key In settings.Keys
                elementData(key) = settings(key)
            Next
            Elements(sensor.Key) = elementData
            Print("element " & sensor.Key & " """ & sensor.Value & """ " & Describe(elementData))
            Print("  options " & Describe(plugin.CreateOptions(sensor.Key, elementData)) & " lcdsys2 options " & Describe(plugin.LCDSys2_CreateOptions(sensor.Key, elementData)))
        Next
    End Sub

    ''' <summary>One tick: values for every element, kept in GLOBAL_CachedValues, and the custom draws.</summary>
    Public Sub Tick(ByVal plugin As IPlugin, ByVal run As Integer)
        plugin.CallBacks("willrequestvalues")
        For Each element In Elements
            Dim answer As Hashtable = plugin.CallBacks(element.Key)
            Dim value As Object = Nothing
            If answer IsNot Nothing Then value = answer("value")
            Stores("GLOBAL_CachedValues")(element.Key) = value
            Print("value " & element.Key & " = " & Describe(value))
            If plugin.SensorHasCustomDraw(element.Key) Then
                Print("display " & element.Key & " " & Describe(plugin.DisplayOnLCD(element.Key, element.Value, PluginOptions, run)))
                plugin.LCDSys2_DisplayOnLCD(element.Key, element.Value, PluginOptions, run)
            End If
        Next
    End Sub

    Public Sub Run(ByVal plugin As IPlugin, ByVal ticks As Integer, ByVal settings As Hashtable)
        Load(plugin, settings)
        AddElements(plugin, settings)
        For run As Integer = 1 To ticks
            Print("tick " & run)
            Tick(plugin, run)
        Next
    End Sub

    ''' <summary>Tables as {key: value} with sorted keys, lists as [a, b].</summary>
    Public Shared Function Describe(ByVal item As Object) As String
        Dim parts As New List(Of String)
        If TypeOf item Is IDictionary Then
            For Each entry As DictionaryEntry In CType(item, IDictionary)
                parts.Add(entry.Key & ": " & Describe(entry.Value))
            Next
            parts.Sort()
            Return "{" & String.Join(", ", parts) & "}"
        ElseIf TypeOf item Is IEnumerable AndAlso Not TypeOf item Is String Then
            For Each part In CType(item, IEnumerable)
                parts.Add(Describe(part))
            Next
            Return "[" & String.Join(", ", parts) & "]"
        End If
        Return CStr(item)
    End Function

End Class
