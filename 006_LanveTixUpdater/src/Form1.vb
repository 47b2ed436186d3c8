Imports System.Net
Imports System.IO
Imports System.ComponentModel
Imports Ionic.Zip

''' <summary>
''' Checks an update server for a newer LanveTix build, downloads it as a zip and installs it into
''' this program's folder. Form1_Load reads the current version and server address from stored
''' settings and points WebBrowser1 at updater.php, optionally with a beta code.
''' WebBrowser1_DocumentCompleted parses the comma-separated reply, compares versions and calls
''' DownloadFile. WebClient events then drive the rest: progress moves ProgressBar2, and
''' _DownloadFileCompleted stops LanveTix, backs up and empties LCDSysInfo, extracts update.zip and
''' offers to start LanveTix. CURRENT_VERSION and beta are set at load and read by the later steps.
''' </summary>
Public Class Form1
    
    ''' <summary>
    ''' Set to True in Form1_Load only when exactly one command-line argument is given; it selects
    ''' the Debug download folder and enables the fourth version part in the comparison.
    ''' </summary>
    Public beta = False
    ''' <summary>
    ''' Newest entries go on top. Once the box holds more than 180 lines, its text is replaced by a
    ''' single "Cleared" line before the new entry is prepended. Always returns True.
    ''' </summary>
    Function DebugLog(ByVal text As String)
        If debugtext.Lines.Length > 180 Then
            debugtext.Text = DateTime.Now() + ": Cleared"
        End If

        debugtext.Text = DateTime.Now() + ":" + text + vbCrLf + debugtext.Text
        Return True
    End Function

    Private Sub _DownloadFileCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
        Try
            ' A failed download arrives here as e.Error rather than as a thrown exception;
            ' rethrowing sends it to the outer Catch, which logs it and shows it.
            If e.Error IsNot Nothing Then Throw e.Error
            ProgressBar2.Value = ProgressBar2.Maximum

            Try
                DebugLog("Checking if BackupUpdates folder exist")
                If Not System.IO.Directory.Exists(Application.StartupPath & "\BackupUpdates") Then

                    DebugLog("Does not ,creating it")
                    System.IO.Directory.CreateDirectory(Application.StartupPath & "\BackupUpdates")

                End If
            Catch ex As Exception
                Throw
            End Try


            Dim args(2) As String
            ' args(0) is the zip that DownloadFile saved; args(1) is the root that entries are
            ' extracted into, so entry paths keep their folders beneath it.
            args(0) = Application.StartupPath + "/update.zip"
            args(1) = Application.StartupPath
            Label3.Text = "Install Progress: " + Application.StartupPath


            ' Every process named LanveTix is killed before its files are zipped, deleted and
            ' overwritten below.
            For Each prog As System.Diagnostics.Process In System.Diagnostics.Process.GetProcessesByName("LanveTix")

                DebugLog("Killed LanveTix running process")
                prog.Kill()
            Next

            Dim backupVersion As Integer = 0
            ' Finds the first unused backup index for this version. For example, if
            ' version_1.2.3_0.zip and version_1.2.3_1.zip exist, the loop stops at 2, so earlier
            ' backups are never overwritten.
            While (File.Exists(Application.StartupPath & "\BackupUpdates\version_" & CURRENT_VERSION & "_" & (backupVersion) & ".zip"))
                DebugLog("Previous backup " & Application.StartupPath & "\BackupUpdates\version_" & CURRENT_VERSION & "_" & (backupVersion) & ".zip" & "exists")
                backupVersion = backupVersion + 1
            End While

            DebugLog("Using backup as " & Application.StartupPath & "\BackupUpdates\version_" & CURRENT_VERSION & "_" & (backupVersion) & ".zip")

            Using zip As New Ionic.Zip.ZipFile()

                ' The whole LCDSysInfo folder, including subfolders, is zipped before anything in
                ' it is deleted.
                zip.AddDirectory(Application.StartupPath + "\LCDSysInfo")

                zip.Save(Application.StartupPath & "\BackupUpdates\version_" & CURRENT_VERSION & "_" & (backupVersion) & ".zip")

            End Using

            DebugLog("Old LCDSysInfo files backed up to BackupUpdates")


            Dim DirInfo As New IO.DirectoryInfo(Application.StartupPath & "\LCDSysInfo\")

            ' GetFiles is not recursive, so only files directly in LCDSysInfo are deleted;
            ' subfolders and their files stay and are overwritten by extraction.
            For Each File As IO.FileInfo In DirInfo.GetFiles()
                File.Delete()
            Next

            DebugLog("Old LCDSysInfo files deleted")

            Using zip As ZipFile = ZipFile.Read(args(0))
                ' The bar counts every entry, but only extracted ones advance it, so skipped
                ' entries leave it short of the maximum.
                ProgressBar1.Maximum = zip.Entries.Count

                Dim entry As ZipEntry

                For Each entry In zip
                    ' Entries whose names contain the updater executable or Ionic.Zip.dll are left
                    ' out, so those files on disk are not replaced by this run.
                    If entry.FileName.IndexOf("LanveTix_Updater.exe") > -1 Or entry.FileName.IndexOf("Ionic.Zip.dll") > -1 Then
                        Continue For
                    End If

                    ' Leftover files with these suffixes next to an entry's target are removed
                    ' before it is extracted over the existing file.
                    If IO.File.Exists(args(1) & "\" & entry.FileName & ".tmp") Then 
                        File.Delete(args(1) & "\" & entry.FileName & ".tmp")
                        DebugLog("Left over .TMP deleted")
                    End If

                    If IO.File.Exists(args(1) & "\" & entry.FileName & ".PendingOverwrite") Then
                        File.Delete(args(1) & "\" & entry.FileName & ".PendingOverwrite")
                        DebugLog("Left over .PendingOverwrite deleted")
                    End If


                    DebugLog("Unzipping " & entry.FileName & " to " & args(1))
                    entry.Extract(args(1), ExtractExistingFileAction.OverwriteSilently)
                    ProgressBar1.Value = ProgressBar1.Value + 1
                    System.Threading.Thread.Sleep(20)

                Next

                DebugLog("Finished unzipping " & zip.Entries.Count & " entries to " & args(1))

                Dim Result = MessageBox.Show("Installation Finished, do you wish to start LanveTix now?", "Done", MessageBoxButtons.YesNo)

                If Result = DialogResult.Yes Then
                    Dim prs As New Process()

                    ' The path in the Filename is fully qualified, whatever the working folder
                    prs.StartInfo.WorkingDirectory = Application.StartupPath
                    prs.StartInfo.FileName = Application.StartupPath + "/LanveTix.exe"
                    prs.Start()
                    Me.Close()
                End If
            End Using

        Catch ex As Exception
            DebugLog("EXCEPTION: " & ex.ToString)
            MsgBox("Exception: " & ex.ToString)
        End Try
    End Sub


    ' Updates progress bar 2.
    Private Sub _DownloadProgressChanged(ByVal sender As Object, ByVal e As System.Net.DownloadProgressChangedEventArgs)
        DebugLog("Downloaded " & e.BytesReceived & " / " & e.TotalBytesToReceive)
        ' ProgressPercentage runs 0 to 100, matching the Maximum of 100 set before the download
        ' starts.
        ProgressBar2.Value = e.ProgressPercentage
    End Sub

    ''' <summary>
    ''' Returns immediately. The Try catches only errors raised while starting, such as a malformed
    ''' URL; transfer errors reach _DownloadFileCompleted through e.Error. A new WebClient and
    ''' handler pair is created on each call.
    ''' </summary>
    Sub DownloadFile(ByVal _URL As String, ByVal _SaveAs As String)

        Try
            DebugLog("Download file of " & _URL & " started")
            Label2.Text = "Download Progress: " + _URL
            Dim _WebClient As New System.Net.WebClient()

            AddHandler _WebClient.DownloadProgressChanged, AddressOf _DownloadProgressChanged

            AddHandler _WebClient.DownloadFileCompleted, AddressOf _DownloadFileCompleted

            _WebClient.DownloadFileAsync(New Uri(_URL), _SaveAs)


        Catch ex As Exception
            MsgBox("Exception caught in process: " & ex.ToString)
        End Try
    End Sub

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Dim args As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = My.Application.CommandLineArgs

        Dim betaCode As String = ""

        ' One argument is taken as a beta code; with none or several, the normal channel is used.
        If args.Count = 1 Then
            betaCode = args(0)
            Me.beta = True
        End If


        ' GetSetting reads the stored VB application setting under rtss_window/General and falls
        ' back to the given default when it is absent.
        Dim updateserver As String = GetSetting("rtss_window", "General", "UpdateServer", "https://updates.example") & "/updater/updater.php"

        If betaCode = "" Then
            updateserver = GetSetting("rtss_window", "General", "UpdateServer", "https://updates.example") & "/updater/updater.php"
        Else
            updateserver = GetSetting("rtss_window", "General", "UpdateServer", "https://updates.example") & "/updater/updater.php?beta=" & betaCode
        End If

        Try
            ' With no stored version the default "0.0.0" is used, so any server version with a
            ' positive part counts as newer.
            CURRENT_VERSION = GetSetting("rtss_window", "General", "Version", "0.0.0")

            DebugLog("Current LanveTix version detected as " & CURRENT_VERSION)

            WebBrowser1.Navigate(updateserver)

        Catch ex As Exception
            MsgBox("Exception: " & ex.ToString)
        End Try

    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs)

    End Sub
    Public CURRENT_VERSION = 0
    Private Sub Button2_Click(sender As Object, e As EventArgs)

    End Sub


    Private Sub WebBrowser1_DocumentCompleted(sender As Object, e As WebBrowserDocumentCompletedEventArgs) Handles WebBrowser1.DocumentCompleted
        ' Expected reply: four comma-separated fields, where fields(0) is "[fail" for a rejected
        ' beta code, fields(1) is the zip file name appended to the download path and fields(2) is
        ' the dotted version.
        Dim reply As String = WebBrowser1.DocumentText

        Dim fields As String() = reply.Split(",")

        If fields.Length = 4 Then
            If fields(0) = "[fail" Then
                ' End terminates the whole application at once; no download is started.
                MsgBox("invalid beta code")
                End
            End If

            DebugLog("Latest version received as: " & fields(1) & " (" & fields(2) & ")")

            Me.ProgressBar2.Maximum = 100

            ' Val turns each dotted part into a number, so "1.10.0" compares as 1, 10, 0 and is
            ' newer than "1.9.0".
            Dim newest = Array.ConvertAll(fields(2).Split("."), Function(part) Val(part))


            Dim current = Array.ConvertAll(CStr(CURRENT_VERSION).Split("."), Function(part) Val(part))

            Dim needupdate As String = "NO"

            Try
                If newest(0) > current(0) Then
                    needupdate = "NEW"
                ElseIf newest(0) = current(0) And newest(1) > current(1) Then
                    needupdate = "NEW"
                ElseIf newest(0) = current(0) And newest(1) = current(1) And newest(2) > current(2) Then
                    needupdate = "NEW"
                ElseIf beta = True And newest(0) = current(0) And newest(1) = current(1) And newest(2) = current(2) And newest.length = 4 And current.length = 4 AndAlso newest(3) > current(3) Then
                    needupdate = "NEW"
                ElseIf beta = True And newest(0) = current(0) And newest(1) = current(1) And newest(2) = current(2) And newest.length = 4 And current.length = 3 Then
                    needupdate = "NEW"
                ElseIf newest(0) = current(0) And newest(1) = current(1) And newest(2) = current(2) Then
                    needupdate = "SAME"
                End If

            Catch ex As Exception
                MsgBox("ERROR: " & ex.Message & ex.StackTrace)
            End Try

            If needupdate = "NO" Then
                DebugLog("Version detected " & CURRENT_VERSION & " is newer than " & fields(2) & " - No need to update")
            ElseIf needupdate = "NEW" Then
                DebugLog("Version detected " & CURRENT_VERSION & " is older than " & fields(2) & " - Update required")
            Else
                DebugLog("Version detected " & CURRENT_VERSION & " is the same as " & fields(2) & " - No need to update")
            End If

            ' NO and SAME both ask before reinstalling; NEW downloads at once. Both paths use the
            ' same download URLs.
            If needupdate = "NO" Or needupdate = "SAME" Then

                Dim Result = MessageBox.Show("Your version is currently up to date, do you still want to re-install it?", "No need to update", MessageBoxButtons.YesNo)

                If Result = DialogResult.Yes Then
                    If beta = True Then
                        DownloadFile(GetSetting("rtss_window", "General", "UpdateServer", "https://updates.example") & "/UserFiles/LanveTix/Debug/" & fields(1), Application.StartupPath + "/update.zip")
                    Else
                        DownloadFile(GetSetting("rtss_window", "General", "UpdateServer", "https://updates.example") & "/UserFiles/LanveTix/" & fields(1), Application.StartupPath + "/update.zip")
                    End If
                End If

            Else
                If beta = True Then
                    DownloadFile(GetSetting("rtss_window", "General", "UpdateServer", "https://updates.example") & "/UserFiles/LanveTix/Debug/" & fields(1), Application.StartupPath + "/update.zip")
                Else
                    DownloadFile(GetSetting("rtss_window", "General", "UpdateServer", "https://updates.example") & "/UserFiles/LanveTix/" & fields(1), Application.StartupPath + "/update.zip")
                End If

            End If
        Else
            DebugLog("Error downloading index file , output was: " & WebBrowser1.DocumentText)
            MsgBox("Error downloading index file , output was: " & WebBrowser1.DocumentText)
            ' Button1 reveals a retry that navigates to updater.php again without the beta query
            ' string.
            Button1.Visible = True

        End If

    End Sub


    Private Sub Button1_Click_1(sender As Object, e As EventArgs) Handles Button1.Click

        WebBrowser1.Navigate(GetSetting("rtss_window", "General", "UpdateServer", "https://updates.example") & "/updater/updater.php")

    End Sub
End Class
