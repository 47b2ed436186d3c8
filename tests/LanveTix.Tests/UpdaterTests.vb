Imports System.IO
Imports LanveTix_Updater

Public Class UpdaterTests

    ' The install folder: the tests' folder, where the Updater and its update stand beside LCDSysInfo.
    Shared ReadOnly Here As String = AppDomain.CurrentDomain.BaseDirectory

    ' The update package as stubs/serve.sh makes it.
    Shared Function UpdatePackage(ByVal label As String) As Byte()
        ' The zip is built in memory. The updater and Ionic.Zip.dll entries are empty, so U5 can
        ' check that installing skips the former and leaves no copy of the latter.
        Using zip As New Ionic.Zip.ZipFile, stream As New MemoryStream
            zip.AddEntry("LanveTix.exe", File.ReadAllBytes(Path.Combine(Here, "LanveTixHost.exe")))
            ' The label "release" or "debug" is how tests tell which package was installed: they
            ' read LCDSysInfo/version.txt.
            zip.AddEntry("LCDSysInfo/version.txt", label)
            zip.AddEntry("LanveTix_Updater.exe", "")
            zip.AddEntry("Ionic.Zip.dll", "")
            zip.Save(stream)
            Return stream.ToArray()
        End Using
    End Function

    ' The update server replies and serves LanveTix_1.2.0.zip; the Updater starts in the install folder with its command line.
    Shared Function Start(ByVal server As StandInServer, ByVal reply As String, ByVal ParamArray args As String()) As Form1
        ' Only with exactly one argument does the reply sit behind "?beta=" plus that argument.
        ' Otherwise it is at the bare path.
        server.Files("/updater/updater.php" & If(args.Length = 1, "?beta=" & args(0), "")) = Text.Encoding.ASCII.GetBytes(reply)
        ' Both packages are served only under the name LanveTix_1.2.0.zip. A reply naming another
        ' file, as in the failed-download test, gets a 404.
        server.Files("/UserFiles/LanveTix/LanveTix_1.2.0.zip") = UpdatePackage("release")
        server.Files("/UserFiles/LanveTix/Debug/LanveTix_1.2.0.zip") = UpdatePackage("debug")
        ' The command line is set before Form1 is built, so the Updater reads these arguments.
        Ui.CommandLine(GetType(Form1).Assembly, args)
        Environment.CurrentDirectory = Here
        Environment.SetEnvironmentVariable("MONO_BROWSER_ENGINE", "webkit")
        ' Earlier tests' backups and installs are removed. A fresh LCDSysInfo then holds only
        ' old.txt, which shows whether the folder was backed up, replaced or left alone.
        For Each folder In {"BackupUpdates", "LCDSysInfo"}
            If Directory.Exists(Path.Combine(Here, folder)) Then Directory.Delete(Path.Combine(Here, folder), True)
        Next
        Directory.CreateDirectory(Path.Combine(Here, "LCDSysInfo"))
        File.WriteAllText(Path.Combine(Here, "LCDSysInfo/old.txt"), "old")
        Dim form As New Form1
        ' Show, not ShowDialog, keeps the test thread free to pump messages through PumpUntil.
        form.Show()
        Return form
    End Function

    <Fact>
    Public Sub U1_StartLogsTheInstalledVersionAndSendsTheBetaCode()
        Using version As New Setting("Version", "1.2.0"), server As New StandInServer("UpdateServer"), ui As New Ui(Sub(form) Ui.Click(form, "No"))
            ' The reply is "[status,package,latest version,x]". Here the installed and latest
            ' versions are both 1.2.0, with beta code "abc".
            Dim form = Start(server, "[ok,LanveTix_1.2.0.zip,1.2.0,x]", "abc")
            ui.PumpUntil(Function() ui.Shown.Count > 0)
            Assert.Contains("Current LanveTix version detected as 1.2.0", Ui.Log(form))
            ' One request only: answering "No" to the reinstall question means no package is
            ' fetched.
            Assert.Equal({"/updater/updater.php?beta=abc"}, server.Requests)
            form.Close()
        End Using
    End Sub

    <Fact>
    Public Sub U2_AnyOtherReplyIsLoggedShownAndTryAgainAsksAgain()
        Using version As New Setting("Version", "1.2.0"), server As New StandInServer("UpdateServer"), ui As New Ui(Sub(form) Ui.Click(form, "OK"))
            ' A reply with only two fields counts as an error rather than a version answer.
            Dim form = Start(server, "[ok,LanveTix_1.2.0.zip]")
            ui.PumpUntil(Function() ui.Shown.Count = 1)
            ' The message has a space before the comma.
            Assert.Equal("Error downloading index file , output was: [ok,LanveTix_1.2.0.zip]", ui.Shown(0))
            Assert.Contains("Error downloading index file , output was: [ok,LanveTix_1.2.0.zip]", Ui.Log(form))
            ' Button1 is the try-again button, shown after the error.
            Dim tryAgain = form.Controls("Button1")
            Assert.True(tryAgain.Visible)
            CType(tryAgain, Button).PerformClick()
            ui.PumpUntil(Function() ui.Shown.Count = 2)
            ' Without a beta argument, both requests use the bare path.
            Assert.Equal({"/updater/updater.php", "/updater/updater.php"}, server.Requests)
            form.Close()
        End Using
    End Sub

    <Fact>
    Public Sub U2_FailReplySaysInvalidBetaCodeAndEnds()
        ' The Updater runs as its own mono process here, so its ending after the fail reply shows
        ' as an exit code. No Version setting is made for this test.
        Using server As New StandInServer("UpdateServer")
            server.Files("/updater/updater.php?beta=bad") = Text.Encoding.ASCII.GetBytes("[fail,,,]")
            Dim start As New ProcessStartInfo("mono", "LanveTix_Updater.exe bad") With {.WorkingDirectory = Here, .UseShellExecute = False}
            start.EnvironmentVariables("MONO_BROWSER_ENGINE") = "webkit"
            Using program = Process.Start(start)
                ' The message box is a window of its own, titled with the program's name; Return answers it.
                Dim box = Process.Start(New ProcessStartInfo("xdotool", "search --sync --onlyvisible --name ^LanveTix_Updater$ key --window %1 Return") With {.UseShellExecute = False})
                ' The wait is capped at 30 seconds so a box left unanswered fails the test instead
                ' of hanging it.
                Assert.True(program.WaitForExit(30000), "the Updater did not end")
                Assert.Equal(0, program.ExitCode)
                ' xdotool having exited means it found the box by its title and sent Return.
                Assert.True(box.HasExited)
                Assert.Equal({"/updater/updater.php?beta=bad"}, server.Requests)
            End Using
        End Using
    End Sub

    <Theory>
    <InlineData("1.0.0", "1.2.0", "", "is older than 1.2.0 - Update required")>
    <InlineData("1.2.0", "1.2.0", "", "is the same as 1.2.0 - No need to update")>
    <InlineData("1.3.0", "1.2.0", "", "is newer than 1.2.0 - No need to update")>
    <InlineData("1.2.0", "1.2.0.1", "abc", "is older than 1.2.0.1 - Update required")>
    <InlineData("1.2.0.1", "1.2.0.2", "abc", "is older than 1.2.0.2 - Update required")>
    <InlineData("1.2.0", "1.2.0.1", "", "is the same as 1.2.0.1 - No need to update")>
    <InlineData("1.9.0", "1.10.0", "", "is older than 1.10.0 - Update required")>
    Public Sub U3_VerdictOnTheVersions(ByVal installed As String, ByVal latest As String, ByVal betaCode As String, ByVal verdict As String)
        Using version As New Setting("Version", installed), server As New StandInServer("UpdateServer"), ui As New Ui(Sub(form) Ui.Click(form, "No"))
            ' An empty beta code passes no argument, so the request has no query.
            Dim form = Start(server, "[ok,LanveTix_1.2.0.zip," & latest & ",x]", If(betaCode = "", {}, {betaCode}))
            ui.PumpUntil(Function() ui.Shown.Count > 0)
            Assert.Contains("Latest version received as: LanveTix_1.2.0.zip (" & latest & ")", Ui.Log(form))
            Assert.Contains("Version detected " & installed & " " & verdict, Ui.Log(form))
            ' When an update is required, the install runs first and the first box asks to start
            ' LanveTix. Otherwise the first box asks about reinstalling. Either way "No" ends the
            ' flow.
            Assert.Equal(If(verdict.EndsWith("Update required"), "Installation Finished, do you wish to start LanveTix now?", "Your version is currently up to date, do you still want to re-install it?"), ui.Shown(0))
            form.Close()
        End Using
    End Sub

    <Fact>
    Public Sub U4_ReinstallWithABetaCodeDownloadsTheDebugPackage()
        ' Shown gets the box's text before the answer runs. So the first box, the reinstall
        ' question, sees Count 1 and gets "Yes", and the start question gets "No".
        Using version As New Setting("Version", "1.2.0"), server As New StandInServer("UpdateServer"), ui As New Ui(Sub(form) Ui.Click(form, If(ui.Shown.Count = 1, "Yes", "No")))
            Dim form = Start(server, "[ok,LanveTix_1.2.0.zip,1.2.0,x]", "abc")
            ui.PumpUntil(Function() ui.Shown.Count = 2)
            ' A beta code sends the download to the Debug folder on the server.
            Assert.Equal("/UserFiles/LanveTix/Debug/LanveTix_1.2.0.zip", server.Requests.Last())
            Assert.Equal(100, CType(form.Controls("ProgressBar2"), ProgressBar).Value)
            Assert.Contains("Download file of " & server.Url & "/UserFiles/LanveTix/Debug/LanveTix_1.2.0.zip started", Ui.Log(form))
            ' The "debug" label confirms that the Debug package, not the release one, was
            ' unpacked.
            Assert.Equal("debug", File.ReadAllText(Path.Combine(Here, "LCDSysInfo/version.txt")))
            form.Close()
        End Using
    End Sub

    <Fact>
    Public Sub U4_AFailedDownloadIsShownAndLeavesLCDSysInfoAsItWas()
        Using version As New Setting("Version", "1.2.0"), server As New StandInServer("UpdateServer"), ui As New Ui(Sub(form) Ui.Click(form, "OK"))
            ' LanveTix_1.3.0.zip is not served, so the download gets a 404, which surfaces as a
            ' WebException.
            Dim form = Start(server, "[ok,LanveTix_1.3.0.zip,1.3.0,x]")
            ui.PumpUntil(Function() ui.Shown.Count > 0)
            ' Single also checks that no other box followed the error.
            Assert.StartsWith("Exception: System.Net.WebException", ui.Shown.Single())
            Assert.Equal("old", File.ReadAllText(Path.Combine(Here, "LCDSysInfo/old.txt")))
            form.Close()
        End Using
    End Sub

    <Fact>
    Public Sub U5_InstallBacksUpReplacesAndStartsLanveTix()
        ' Installed 1.0.0 is older than 1.2.0, so the install runs without a reinstall question.
        ' "Yes" then answers the start question.
        Using version As New Setting("Version", "1.0.0"), server As New StandInServer("UpdateServer"), ui As New Ui(Sub(form) Ui.Click(form, "Yes"))
            Dim form = Start(server, "[ok,LanveTix_1.2.0.zip,1.2.0,x]")
            ' With version_1.0.0_0.zip already present, the new backup is expected as
            ' version_1.0.0_1.zip.
            Directory.CreateDirectory(Path.Combine(Here, "BackupUpdates"))
            File.WriteAllText(Path.Combine(Here, "BackupUpdates/version_1.0.0_0.zip"), "an earlier backup")
            File.WriteAllText(Path.Combine(Here, "LanveTix.exe.tmp"), "")
            File.WriteAllText(Path.Combine(Here, "LanveTix.exe.PendingOverwrite"), "")
            ' The size is taken before installing, to show that the package's empty
            ' LanveTix_Updater.exe entry did not overwrite the running updater.
            Dim updaterSize = New FileInfo(Path.Combine(Here, "LanveTix_Updater.exe")).Length
            ' Started from another working folder: the Updater works on its own folder all the same.
            Environment.CurrentDirectory = Path.GetTempPath()
            ' Answering "Yes" to start LanveTix ends with the form disposed, so this waits for
            ' that.
            ui.PumpUntil(Function() form.IsDisposed)
            Using backup = Ionic.Zip.ZipFile.Read(Path.Combine(Here, "BackupUpdates/version_1.0.0_1.zip"))
                ' The backup holds the old LCDSysInfo contents, named relative to that folder.
                Assert.Equal({"old.txt"}, backup.EntryFileNames.ToArray())
            End Using
            ' After the install, LCDSysInfo holds only the package's version.txt; old.txt is gone.
            Assert.Equal({Path.Combine(Here, "LCDSysInfo", "version.txt")}, Directory.GetFiles(Path.Combine(Here, "LCDSysInfo")))
            Assert.Equal("release", File.ReadAllText(Path.Combine(Here, "LCDSysInfo/version.txt")))
            Assert.False(File.Exists(Path.Combine(Here, "LanveTix.exe.tmp")) Or File.Exists(Path.Combine(Here, "LanveTix.exe.PendingOverwrite")) Or File.Exists(Path.Combine(Here, "Ionic.Zip.dll")))
            Assert.Equal(updaterSize, New FileInfo(Path.Combine(Here, "LanveTix_Updater.exe")).Length)
            Assert.Equal({"Installation Finished, do you wish to start LanveTix now?"}, ui.Shown)
        End Using
    End Sub

End Class
