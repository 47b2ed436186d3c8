Imports System.IO
Imports BelsaTra

''' <summary>
''' Each test starts Form1 in this process, and the answer to every dialog it shows comes from the
''' lambda passed to the Ui constructor. The download server answers only the paths put into
''' server.Files, and server.Requests records every path asked for.
''' </summary>
Public Class BelsaTraTests

    ' The driver package as stubs/serve.sh makes it: the stand-in installer as install-driver.bat, beside a driver file.
    Shared Function DriverPackage() As Byte()
        ' The zip is built in memory. DriverInstaller.exe goes in under the name
        ' install-driver.bat, so unpacking and running the package executes that program, which
        ' lists each file beside it with its size and ends with "DRIVER INSTALLATION FINISHED".
        Using zip As New Ionic.Zip.ZipFile, stream As New MemoryStream
            ' The installer is read from the tests' own output folder, so DriverInstaller.exe must
            ' be built into that folder.
            zip.AddEntry("install-driver.bat", File.ReadAllBytes(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DriverInstaller.exe")))
            zip.AddEntry("lcdsysinfo.inf", "; stand-in driver")
            zip.Save(stream)
            Return stream.ToArray()
        End Using
    End Function

    ' BelsaTra started in this process with its command line; its folder is the tests' folder.
    Shared Function Start(ByVal ParamArray args As String()) As Form1
        ' The command line is set before Form1 is created. From the tests, "3.5" or "2.8" names
        ' the device; with no argument, the "Select a device" dialog appears and must be answered.
        Ui.CommandLine(GetType(Form1).Assembly, args)
        ' Both install folders are deleted first, so files left by an earlier test cannot satisfy
        ' this test's File.Exists and Directory.Exists checks.
        For Each folder In {"LCDSysInfo", "LCDSysInfo2"}
            If Directory.Exists(Path.Combine(Application.StartupPath, folder)) Then Directory.Delete(Path.Combine(Application.StartupPath, folder), True)
        Next
        Dim form As New Form1
        ' Show rather than ShowDialog returns control to the test, which then pumps messages until
        ' its condition holds.
        form.Show()
        Return form
    End Function

    <Fact>
    Public Sub B1_B3_B4_DialogButtonDownloadsAndInstallsThe28Driver()
        ' OK_Button on the device dialog picks the 2.8 device, whose package is
        ' Driver_Install_1.0.zip and which installs into LCDSysInfo. OK answers every other box
        ' shown.
        Using server As New StandInServer("DownloadServer"), ui As New Ui(Sub(form) Ui.Click(form, If(form.Text = "Select a device", "OK_Button", "OK")))
            server.Files("/UserFiles/Driver_Install_1.0.zip") = DriverPackage()
            Dim form = Start()
            Dim bar = CType(form.Controls("ProgressBar1"), ProgressBar)
            ' The asserts below run only once the installer's last line is in the log and
            ' ProgressBar1 is full.
            ui.PumpUntil(Function() Ui.Log(form).Contains("DRIVER INSTALLATION FINISHED") AndAlso bar.Value = bar.Maximum)
            Dim log = Ui.Log(form)
            ' GetSetting falls back to "0.0.0" when nothing is stored, so this holds on a machine
            ' with no saved version.
            Assert.Contains("Current LanveTix version detected as " & GetSetting("rtss_window", "General", "Version", "0.0.0"), log)
            Assert.Contains("Download file of " & server.Url & "/UserFiles/Driver_Install_1.0.zip started", log)
            Assert.Equal(100, CType(form.Controls("ProgressBar2"), ProgressBar).Value)
            Assert.Contains("Unzipping install-driver.bat to ", log)
            ' 20 bytes is the size of lcdsysinfo.inf as extracted from DriverPackage, three more
            ' than its 17 characters. Changing that entry's text changes this number.
            Assert.Contains("lcdsysinfo.inf (20 bytes): Signability test complete.", log)
            Assert.True(File.Exists(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LCDSysInfo/Driver/AutoInstall/lcdsysinfo.inf")))
            ' Single fails unless exactly one message was shown.
            Assert.StartsWith("Installation of the driver will begin", ui.Shown.Single())
            form.Close()
        End Using
    End Sub

    <Fact>
    Public Sub B2_DeviceGivenOnTheCommandLine()
        Using server As New StandInServer("DownloadServer"), ui As New Ui(Sub(form) Ui.Click(form, "OK"))
            server.Files("/UserFiles/Driver_Install_2.0.zip") = DriverPackage()
            Dim form = Start("3.5")
            ui.PumpUntil(Function() ui.Shown.Count > 0)
            ' Exactly one request was made: "3.5" maps to Driver_Install_2.0.zip, and nothing else
            ' was fetched.
            Assert.Equal({"/UserFiles/Driver_Install_2.0.zip"}, server.Requests)
            Assert.True(File.Exists(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LCDSysInfo2/Driver/AutoInstall/install-driver.bat")))
            form.Close()
        End Using
    End Sub

    <Fact>
    Public Sub The35ButtonWithAReplyThatIsNotAZipIsLoggedAndShown()
        ' OK_Button2 picks the 3.5 device. Its package is answered with HTML, so unzipping throws
        ' a ZipException, which must appear in the box and, in upper case, in the log.
        Using server As New StandInServer("DownloadServer"), ui As New Ui(Sub(form) Ui.Click(form, If(form.Text = "Select a device", "OK_Button2", "OK")))
            server.Files("/UserFiles/Driver_Install_2.0.zip") = Text.Encoding.ASCII.GetBytes("<html>Not Found</html>")
            Dim form = Start()
            ui.PumpUntil(Function() ui.Shown.Count > 0)
            Assert.Equal({"/UserFiles/Driver_Install_2.0.zip"}, server.Requests)
            Assert.StartsWith("Exception: Ionic.Zip.ZipException", ui.Shown.Single())
            Assert.Contains("EXCEPTION: Ionic.Zip.ZipException", Ui.Log(form))
            Assert.False(Directory.Exists(Path.Combine(Application.StartupPath, "LCDSysInfo2")))
            form.Close()
        End Using
    End Sub

    <Fact>
    Public Sub AFailedDownloadIsLoggedAndShownAndNothingIsInstalled()
        ' No file is registered for the 2.8 package, so its download fails with a WebException and
        ' LCDSysInfo is never created.
        Using server As New StandInServer("DownloadServer"), ui As New Ui(Sub(form) Ui.Click(form, "OK"))
            Dim form = Start("2.8")
            ui.PumpUntil(Function() ui.Shown.Count > 0)
            Assert.StartsWith("Exception: System.Net.WebException", ui.Shown.Single())
            Assert.Contains("EXCEPTION: System.Net.WebException", Ui.Log(form))
            Assert.False(Directory.Exists(Path.Combine(Application.StartupPath, "LCDSysInfo")))
            form.Close()
        End Using
    End Sub

    <Fact>
    Public Sub ClosingTheDeviceDialogChoosesNeitherDevice()
        Using ui As New Ui(Sub(form) form.Close())
            ' A WinForms dialog closed without a DialogResult set returns Cancel from ShowDialog.
            Assert.Equal(DialogResult.Cancel, New selectDevice().ShowDialog())
        End Using
    End Sub

End Class
