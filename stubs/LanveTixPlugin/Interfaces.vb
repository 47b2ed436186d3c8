' STAND-IN: the LanveTix host's plugin interfaces. LanveTix, the host program, is not here;
' these are only the members that the four plugins implement and call, with the signatures
' their callers use.
Namespace LanveTixPlugin.Interfaces

    ''' <summary>What a plugin offers the host: options, elements, values and its own drawing.</summary>
    Public Interface IPlugin
        Sub Initialize(ByVal Host As IHost)
        ReadOnly Property Name As String
        ReadOnly Property Display As String
        ReadOnly Property Description As String
        Function ComboBoxes() As Hashtable
        Function PluginOptions(ByVal pluginCurrentOptions As Hashtable) As Hashtable
        Function PluginOptionsDefault() As Hashtable
        Function AvailableSensors(ByVal pluginOptions As Hashtable) As Dictionary(Of String, String)
        Function LCDSys2_AvailableSensors(ByVal pluginOptions As Hashtable) As Dictionary(Of String, String)
        Function SensorHasCustomDraw(ByVal sensor_name As String) As Boolean
        Function CreateOptions(ByVal sensor_name As String, ByVal elementData As Hashtable) As Hashtable
        Function LCDSys2_CreateOptions(ByVal sensor_name As String, ByVal elementData As Hashtable) As Hashtable
        Function SetDefaultOptions(ByVal sensor_name As String, ByVal elementData As Hashtable) As Hashtable
        Function CallBacks(ByVal method As String) As Hashtable
        Function DisplayOnLCD(ByVal sensor_name As String, ByVal elementData As Hashtable, ByVal pluginOptions As Hashtable, ByVal cacheRuns As Integer) As ArrayList
        Function LCDSys2_DisplayOnLCD(ByVal sensor_name As String, ByVal elementData As Hashtable, ByVal pluginOptions As Hashtable, ByVal cacheRuns As Integer) As ArrayList
    End Interface

    ''' <summary>What the host offers a plugin: its log, its stores and the LCDSys2 drawing calls.</summary>
    Public Interface IHost
        Sub DebugMessage(ByVal message As String)
        Function AccessHost(ByVal action As String, ByVal store As String, ByVal key As String, ByVal value As Object) As Object
        Sub LCDSys2_Draw_Lines(ByVal points As ArrayList, ByVal joined As Boolean, ByVal color As Integer)
        Sub LCDSys2_Draw_Rectangle(ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer, ByVal color As Integer, ByVal lineWidth As Integer, ByVal style As Integer)
        Sub LCDSys2_Draw_Text_Font(ByVal x As Integer, ByVal y As Integer, ByVal text As String, ByVal width As Integer, ByVal color As Integer, ByVal backColor As Integer, ByVal font As String, ByVal align As Integer, ByVal spacing As Integer, ByVal format As String, ByVal flags As Integer)
        Sub LCDSys2_Draw_Icon(ByVal x As Integer, ByVal y As Integer, ByVal icon As String)
    End Interface

End Namespace
