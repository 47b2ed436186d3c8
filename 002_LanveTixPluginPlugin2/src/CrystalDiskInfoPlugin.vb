' Exposes per-disk values that another program writes to the registry under HKEY_CURRENT_USER as
' five sensors per disk. AvailableSensors reads DiskCount from the configured root key, opens one
' subkey per disk and caches it in CM_DisksAvailable, returning the sensor ids. When CallBacks
' receives "willrequestvalues", grabdata copies the current registry values of each cached disk
' into CM_Data. Any other callback name is then looked up as a sensor id in CM_Data. Disks appear
' in CM_Data only after AvailableSensors has listed them.
Imports LanveTixPlugin.Interfaces
Imports Microsoft.Win32
Imports System.Collections.Generic
Public Class CrystalDiskInfoPlugin
    Implements IPlugin

    Public testvar As Integer = 1
    ''' <summary>
    ''' Set by Initialize. CallBacks, AvailableSensors and grabdata all call through it, so calling
    ''' them before Initialize fails with a null reference.
    ''' </summary>
    Private objHost As IHost

    Public ReadOnly Property Description() As String Implements LanveTixPlugin.Interfaces.IPlugin.Description
        Get
            Return "This plugin allows to use the CrystalMark sensors on LanveTix. Developed by NovaQuill"
        End Get
    End Property


    Public ReadOnly Property Name() As String Implements LanveTixPlugin.Interfaces.IPlugin.Name
        Get
            ' grabdata also passes PluginName to the host as the key for this plugin's options, so
            ' renaming it changes which stored options are read.
            Return PluginName
        End Get
    End Property

    Public ReadOnly Property Display() As String Implements LanveTixPlugin.Interfaces.IPlugin.Display
        Get
            Return "lcdsys"
        End Get
    End Property

    Public Sub Initialize(ByVal Host As LanveTixPlugin.Interfaces.IHost) Implements LanveTixPlugin.Interfaces.IPlugin.Initialize
        objHost = Host
    End Sub

    Public PluginName As String = "CrystalMark DiskInfo"
    ''' <summary>
    ''' Opened lazily on first use and then reused, so a later change to the regkey option does not
    ''' reopen the root key.
    ''' </summary>
    Public CM_Registry As RegistryKey = Nothing
    ''' <summary>
    ''' Maps an Integer disk index to a Hashtable holding "diskName" and the open per-disk
    ''' RegistryKey under "reg".
    ''' </summary>
    Public CM_DisksAvailable As New System.Collections.Hashtable
    ''' <summary>
    ''' Maps a sensor id such as "CM.0.Temperature" to the raw object last read from the registry.
    ''' </summary>
    Public CM_Data As New System.Collections.Hashtable
    Public Cache As String

    ''' <summary>
    ''' Returns Nothing for "willrequestvalues", for "willrequestdisplay" and on error. This is
    ''' because only the sensor-lookup branch reaches a Return.
    ''' </summary>
    Public Function CallBacks(ByVal method As String) As System.Collections.Hashtable Implements LanveTixPlugin.Interfaces.IPlugin.CallBacks
        Try
            Dim ans As New System.Collections.Hashtable
            Select Case True
                Case method = "willrequestvalues"
                    grabdata()
                Case method = "willrequestdisplay"
                Case Else
                    ' An unknown sensor id gives Nothing from the Hashtable indexer, so the reply
                    ' still holds a "value" entry, set to Nothing.
                    ans("value") = CM_Data(method)
                    Return ans

            End Select
        Catch ex As Exception
            objHost.DebugMessage("Error grabbing action : " & method)
        End Try
    End Function

    Public Function AvailableSensors(ByVal pluginOptions As System.Collections.Hashtable) As Generic.Dictionary(Of String, String) Implements LanveTixPlugin.Interfaces.IPlugin.AvailableSensors
        Try
            If CM_Registry Is Nothing Then
                ' The regkey path is relative to HKEY_CURRENT_USER. If the key is absent,
                ' OpenSubKey yields Nothing, the next GetValue throws, and the error is logged
                ' below.
                CM_Registry = Registry.CurrentUser.OpenSubKey(pluginOptions.Item("regkey"))
            End If

            Dim diskCount = CM_Registry.GetValue("DiskCount")
            Dim i = 0

            Dim keyList = New Generic.Dictionary(Of String, String)
            ' For example, DiskCount 2 yields the ids CM.0.* and CM.1.*, ten entries in all.
            If diskCount > 0 Then
                For i = 0 To diskCount - 1
                    Dim diskName = CM_Registry.GetValue("Disk" & CStr(i))
                    ' Disks are keyed by the Integer index, the same type grabdata uses with
                    ' ContainsKey. Keying by string would make every lookup miss.
                    ' Close the key that an earlier listing opened for this disk.
                    If CM_DisksAvailable.ContainsKey(i) AndAlso CM_DisksAvailable(i)("reg") IsNot Nothing Then CM_DisksAvailable(i)("reg").Close()
                    CM_DisksAvailable(i) = New System.Collections.Hashtable
                    CM_DisksAvailable(i)("diskName") = diskName
                    ' The value stored in "Disk" & i names the disk's subkey, which is appended
                    ' directly to regkey. That is why the default regkey ends in a backslash.
                    CM_DisksAvailable(i)("reg") = Registry.CurrentUser.OpenSubKey(pluginOptions.Item("regkey") & diskName)
                    ' keyList is new on each call and the ids are unique per index, so Add never
                    ' meets a duplicate here.
                    keyList.Add("CM." & CStr(i) & ".DiskSize", diskName & ": Disk Size")
                    keyList.Add("CM." & CStr(i) & ".DriveLetter", diskName & ": Drive Letter")
                    keyList.Add("CM." & CStr(i) & ".Model", diskName & ": Model")
                    keyList.Add("CM." & CStr(i) & ".Temperature", diskName & ": Temperature")
                    keyList.Add("CM." & CStr(i) & ".TemperatureClass", diskName & ": Temperature Class")
                Next
            End If

            Return keyList
        Catch ex As Exception
            ' On failure the function falls through and returns Nothing instead of a dictionary.
            objHost.DebugMessage("Error loading sensors, Is CristalMark running with External Applications enabled?" & ex.Message & ": " & ex.StackTrace)
        End Try
    End Function

    Public Function LCDSys2_AvailableSensors(ByVal pluginOptions As System.Collections.Hashtable) As Generic.Dictionary(Of String, System.String) Implements LanveTixPlugin.Interfaces.IPlugin.LCDSys2_AvailableSensors
        Return AvailableSensors(pluginOptions)
    End Function

    Public Function SensorHasCustomDraw(ByVal sensor_name As String) As Boolean Implements LanveTixPlugin.Interfaces.IPlugin.SensorHasCustomDraw
        Return False
    End Function

    Public Function ComboBoxes() As System.Collections.Hashtable Implements LanveTixPlugin.Interfaces.IPlugin.ComboBoxes
        Return New System.Collections.Hashtable
    End Function

    Public Function SetDefaultOptions(ByVal sensorId As String, ByVal elementData As System.Collections.Hashtable) As System.Collections.Hashtable Implements LanveTixPlugin.Interfaces.IPlugin.SetDefaultOptions
        ' Passes the element options through unchanged.
        Return elementData
    End Function

    Public Function CreateOptions(ByVal sensorId As String, ByVal elementData As Collections.Hashtable) As Collections.Hashtable Implements LanveTixPlugin.Interfaces.IPlugin.CreateOptions
        Return New System.Collections.Hashtable
    End Function

    Public Function LCDSys2_CreateOptions(ByVal sensorId As String, ByVal elementData As Collections.Hashtable) As Collections.Hashtable Implements LanveTixPlugin.Interfaces.IPlugin.LCDSys2_CreateOptions
        Return New System.Collections.Hashtable
    End Function

    Public Function PluginOptionsDefault() As Collections.Hashtable Implements LanveTixPlugin.Interfaces.IPlugin.PluginOptionsDefault
        Dim ans As New System.Collections.Hashtable
        ' The trailing backslash matters because AvailableSensors concatenates disk subkey names
        ' onto this path without a separator.
        ans.Item("regkey") = "Software\Crystal Dew World\CrystalDiskInfo\"
        Return ans
    End Function

    Public Function PluginOptions(ByVal pluginCurrentOptions As System.Collections.Hashtable) As Collections.Hashtable Implements LanveTixPlugin.Interfaces.IPlugin.PluginOptions
        Dim ans As New System.Collections.Hashtable
        ' Describes one option as three strings: the kind "Text", the label shown, and the option
        ' key "regkey" that AvailableSensors and grabdata read.
        ans.Add(0, New Collections.ArrayList(New String() {"Text", "Registry Path", "regkey"}))
        Return ans
    End Function

    Public Function grabdata()
        ' The host's reply is indexed by "regkey" below to get the stored root path.
        Dim keyname = objHost.AccessHost("plugin_options", PluginName, "regkey", "")
        If CM_Registry Is Nothing Then
            CM_Registry = Registry.CurrentUser.OpenSubKey(keyname("regkey"))
        End If
        ' DiskCount is re-read on every refresh. The ContainsKey test below skips any index that
        ' AvailableSensors has not opened, so newly added disks stay absent until sensors are
        ' listed again.
        Dim diskCount As Integer = CM_Registry.GetValue("DiskCount")
        Dim i = 0

        If diskCount > 0 Then
            For i = 0 To diskCount - 1
                If CM_DisksAvailable.ContainsKey(i) Then
                    ' Values are stored as returned by GetValue, with no conversion. A missing
                    ' value name gives Nothing.
                    CM_Data("CM." & CStr(i) & ".DiskSize") = CM_DisksAvailable(i)("reg").getvalue("DiskSize")
                    CM_Data("CM." & CStr(i) & ".DriveLetter") = CM_DisksAvailable(i)("reg").getvalue("DriveLetter")
                    CM_Data("CM." & CStr(i) & ".Model") = CM_DisksAvailable(i)("reg").getvalue("Model")
                    CM_Data("CM." & CStr(i) & ".Temperature") = CM_DisksAvailable(i)("reg").getvalue("Temperature")
                    CM_Data("CM." & CStr(i) & ".TemperatureClass") = CM_DisksAvailable(i)("reg").getvalue("TemperatureClass")
                End If

            Next
        End If
    End Function

    Public Function DisplayOnLCD(ByVal sensorId As String, ByVal elementData As System.Collections.Hashtable, ByVal pluginOptions As System.Collections.Hashtable, ByVal cacheRuns As Integer) As System.Collections.ArrayList Implements LanveTixPlugin.Interfaces.IPlugin.DisplayOnLCD
        ' No custom drawing is done; SensorHasCustomDraw reports False for every sensor.
        Return New ArrayList
    End Function

    Public Function LCDSys2_DisplayOnLCD(ByVal sensorId As String, ByVal elementData As System.Collections.Hashtable, ByVal pluginOptions As System.Collections.Hashtable, ByVal cacheRuns As Integer) As System.Collections.ArrayList Implements LanveTixPlugin.Interfaces.IPlugin.LCDSys2_DisplayOnLCD
        Return New ArrayList
    End Function

    ''' <summary>
    ''' Packs 8-bit channels into RGB565. For example, (255,128,0) gives r=floor(31.875)=31, g=32,
    ''' b=0, so 31&lt;&lt;11 + 32&lt;&lt;5 = 63488 + 1024 = 64512. Channel values of 256 or more
    ''' spill into the neighbouring field.
    ''' </summary>
    Public Function convertcolorto16bit(ByVal cr, ByVal cg, ByVal cb)
        Dim r As Double = cr / 256 * 32
        Dim g As Double = cg / 256 * 64
        Dim b As Double = cb / 256 * 32
        r = Math.Floor(r)
        g = Math.Floor(g)
        b = Math.Floor(b)

        Dim ans As Integer
        ans = CInt(r) << 11
        ans = ans + (CInt(g) << 5)
        ans = ans + CInt(b)
        Return (ans)
    End Function

End Class
