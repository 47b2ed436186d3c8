Imports LanveTixPlugin.Plugin2
Imports Microsoft.Win32

''' <summary>
''' The plugin reads disks from the registry key given by its "regkey" option, so each test writes
''' or names a key under HKCU.
''' </summary>
Public Class CrystalDiskInfoTests

    ' CrystalDiskInfo's export, written under a key of the test's own and named by the "regkey" option.
    Const Root As String = "Software\LanveTix Tests\CrystalDiskInfo\"

    ''' <summary>
    ''' The layout is DiskCount, Disk0, Disk1 and so on holding each name, and a subkey per name
    ''' with five values. For i=1 that gives "1000 GB", "D:" (Chr(68)) and Temperature 31.
    ''' </summary>
    Private Shared Sub WriteDisks(ByVal ParamArray names As String())
        Using key = Registry.CurrentUser.CreateSubKey(Root)
            key.SetValue("DiskCount", names.Length)
            For i = 0 To names.Length - 1
                key.SetValue("Disk" & i, names(i))
                Using disk = key.CreateSubKey(names(i))
                    disk.SetValue("DiskSize", (i + 1) * 500 & " GB")
                    disk.SetValue("DriveLetter", Chr(67 + i) & ":")
                    disk.SetValue("Model", "Model " & names(i))
                    disk.SetValue("Temperature", 30 + i)
                    disk.SetValue("TemperatureClass", "Good")
                End Using
            Next
        End Using
    End Sub

    <Fact>
    Public Sub P10_P11_TwoDisksListedAndTheirValuesReturned()
        WriteDisks("Disk A", "Disk B")
        ' Finally deletes the whole test tree even when an assert fails, so the next run starts
        ' without stale disks.
        Try
            Dim plugin As New CrystalDiskInfoPlugin
            Dim host = Drive(plugin, "regkey=" & Root)
            ' Two disks with five values each give 10 elements, with ids of the form CM.<disk
            ' index>.<value name>.
            Assert.Equal(10, host.Elements.Count)
            Assert.Equal("Disk B: Temperature", plugin.AvailableSensors(host.PluginOptions(plugin.Name))("CM.1.Temperature"))
            host.Tick(plugin, 1)
            Dim values = host.Stores("GLOBAL_CachedValues")
            Assert.Equal(New Object() {"500 GB", "C:", "Model Disk A", 30, "Good"}, New Object() {values("CM.0.DiskSize"), values("CM.0.DriveLetter"), values("CM.0.Model"), values("CM.0.Temperature"), values("CM.0.TemperatureClass")})
            ' CallBacks can be asked for one id directly, outside a tick, and still reads the
            ' registry values.
            Assert.Equal("Model Disk B", plugin.CallBacks("CM.1.Model")("value"))
            Assert.Equal(31, plugin.CallBacks("CM.1.Temperature")("value"))
        Finally
            Registry.CurrentUser.DeleteSubKeyTree("Software\LanveTix Tests")
        End Try
    End Sub

    <Fact>
    Public Sub MissingKeyGivesTheDebugMessageNotACrash()
        Dim plugin As New CrystalDiskInfoPlugin
        ' With the key missing, no elements are added. Tick still calls "willrequestvalues", which
        ' must log a debug message instead of throwing.
        Dim host = Drive(plugin, "regkey=Software\LanveTix Tests\Missing\")
        host.Tick(plugin, 1)
        Assert.Empty(host.Elements)
        Assert.Contains(host.Printed.Cast(Of String)(), Function(line) line.StartsWith("debug: Error loading sensors, Is CristalMark running with External Applications enabled?"))
        Assert.Contains("debug: Error grabbing action : willrequestvalues", host.Printed.Cast(Of String)())
    End Sub

End Class
