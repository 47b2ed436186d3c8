Imports System.Net
Imports System.Threading


Public Class Form1
    Public beta As Object = False
    Public startupAction As Object = "lanvetix"
    ''' <summary>
    ''' Holds the version read from the settings store in Form1_Load; it is typed Object, so the
    ''' stored string goes straight into the log message.
    ''' </summary>
    Public CURRENT_VERSION As Object = 0
    ''' <summary>
    ''' Application name under which GetSetting looks up the Version and DownloadServer values in
    ''' the per-user Visual Basic settings store.
    ''' </summary>
    Public GLOBAL_RegApp As String = "rtss_window"
    ''' <summary>
    ''' Device-specific subfolder, with leading and trailing backslashes, set by Form1_Load;
    ''' _DownloadFileCompleted appends it to the startup path both to extract the archive and to
    ''' locate install-driver.bat.
    ''' </summary>
    Public DriverUncompressFolder As String
 
#Region "Debug"
    Public Function DebugLog(ByVal text As String)

        If (debugtext.Lines.Length > 180) Then

        End If
        ' New entries are prepended, so the newest line always sits at the top of the log box.
        debugtext.Text = DateTime.Now & ":" & text & vbCrLf & debugtext.Text

        Return True
    End Function


    ''' <summary>
    ''' Receives lines from both standard output and standard error of the install batch. It adds 5
    ''' to ProgressBar1 for each recognised milestone line, jumps to Maximum on the finish marker,
    ''' then logs the line.
    ''' </summary>
    Public Sub proc_OutputDataReceived(ByVal sender As Object, ByVal e As System.Diagnostics.DataReceivedEventArgs)

        Dim data As String = e.Data

        ' When a stream closes, e.Data is Nothing, so IndexOf throws and the empty Catch absorbs
        ' it; DebugLog then logs an empty message.
        Try

            If (data.IndexOf("DRIVER INSTALLATION FINISHED") > -1) Then
                ProgressBar1.Value = ProgressBar1.Maximum
            ElseIf (data.IndexOf("Signability test complete") > -1) Then
                ProgressBar1.Value = ProgressBar1.Value + 5
            ElseIf (data.IndexOf("The following certificate was selected") > -1) Then
                ProgressBar1.Value = ProgressBar1.Value + 5
            ElseIf (data.IndexOf("addstore command completed successfully") > -1) Then
                ProgressBar1.Value = ProgressBar1.Value + 5
            End If

        Catch ex As Exception

        End Try

        DebugLog(e.Data)
    End Sub
#End Region

#Region "Progress Bar"


    ''' <summary>
    ''' Completion handler for the WebClient download. It rethrows any download error into the
    ''' Catch, extracts driver.zip into the device folder, and launches install-driver.bat with its
    ''' output redirected to proc_OutputDataReceived.
    ''' </summary>
    Private Sub _DownloadFileCompleted(ByVal sender As Object, ByVal e As  _
        System.ComponentModel.AsyncCompletedEventArgs)

        Try
            If e.Error IsNot Nothing Then Throw e.Error

            ProgressBar2.Value = ProgressBar2.Maximum

            Dim args(2) As String
            args(0) = Application.StartupPath() & "/driver.zip"

            args(1) = Application.StartupPath() & DriverUncompressFolder
            Label3.Text = "Install Progress: " & args(1)


            Using zip As Ionic.Zip.ZipFile = Ionic.Zip.ZipFile.Read(args(0))
                ' One unit per entry plus 50 spare for the batch milestones. For example, 30
                ' entries give Maximum 80: extraction fills 30, and the 5-step milestones and the
                ' finish marker use the rest.
                ProgressBar1.Maximum = zip.Entries.Count + 50
                Dim entry As Ionic.Zip.ZipEntry
                For Each entry In zip
                    DebugLog("Unzipping " & entry.FileName & " to " & args(1))
                    ' Overwriting existing files lets a repeated run extract over an earlier one
                    ' without failing.
                    entry.Extract(args(1), Ionic.Zip.ExtractExistingFileAction.OverwriteSilently)
                    ProgressBar1.Value = ProgressBar1.Value + 1
                    Thread.Sleep(20)
                Next
                DebugLog("Finished unzipping " & zip.Entries.Count & " entries to " & args(1))


                DebugLog("Starting install process in " & args(1))


                MessageBox.Show("Installation of the driver will begin and you will see the process in the log. If everything works, you will be prompted to accept the driver installation. If this does not happen, you will need to install the driver manually per our guide in http://www.vendor.example/content/faq and you should provide us with the log in this installer to investigate this issue.", "Installation will begin", MessageBoxButtons.OK)


                Dim proc As New Process

                proc.StartInfo.WorkingDirectory = args(1).Replace("\", IO.Path.DirectorySeparatorChar)
                proc.StartInfo.UseShellExecute = False
                proc.StartInfo.CreateNoWindow = True
                ' args(1) already ends in a backslash, so the batch name is appended directly.
                proc.StartInfo.FileName = args(1) & "install-driver.bat"
                proc.StartInfo.RedirectStandardError = True
                proc.StartInfo.RedirectStandardOutput = True
                proc.EnableRaisingEvents = True
                ' Marshals the process event handlers onto the form's UI thread, so
                ' proc_OutputDataReceived can update the controls.
                proc.SynchronizingObject = Me
                Application.DoEvents()

                ' Handlers are attached before Start, and the Begin...ReadLine calls come after
                ' it, as Process requires; the method returns without waiting for the batch to
                ' finish.
                AddHandler proc.ErrorDataReceived, AddressOf proc_OutputDataReceived
                AddHandler proc.OutputDataReceived, AddressOf proc_OutputDataReceived


                proc.Start()
                proc.BeginOutputReadLine()
                proc.BeginErrorReadLine()

            End Using
        Catch ex As Exception
            DebugLog("EXCEPTION: " & ex.ToString())
            MsgBox("Exception: " & ex.ToString())

        End Try

    End Sub

    Private Sub _DownloadProgressChanged(ByVal sender As Object, ByVal e As  _
        System.Net.DownloadProgressChangedEventArgs)

        DebugLog("Downloaded " & e.BytesReceived & " / " & e.TotalBytesToReceive)
        ProgressBar2.Value = e.ProgressPercentage
    End Sub

    ''' <summary>
    ''' Starts an asynchronous download and returns at once. Progress goes to
    ''' _DownloadProgressChanged and completion to _DownloadFileCompleted, so the Try only catches
    ''' errors raised while starting, such as an invalid URL in the Uri constructor.
    ''' </summary>
    Public Sub DownloadFile(ByVal _URL As String, ByVal _SaveAs As String)
        Try
            DebugLog("Download file of " & _URL & " started")

            Label2.Text = "Download Progress: " & _URL

            Dim _WebClient As New System.Net.WebClient()

            AddHandler _WebClient.DownloadProgressChanged, AddressOf _DownloadProgressChanged

            AddHandler _WebClient.DownloadFileCompleted, AddressOf _DownloadFileCompleted
            _WebClient.DownloadFileAsync(New Uri(_URL), _SaveAs)
        Catch ex As Exception
            MsgBox("Exception caught in process: " & ex.ToString())
        End Try
    End Sub

#End Region

    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim args As ObjectModel.ReadOnlyCollection(Of String) = My.Application.CommandLineArgs
        Try
            ' Falls back to "0.0.0" when no Version value is stored.
            CURRENT_VERSION = GetSetting(GLOBAL_RegApp, "General", "Version", "0.0.0")
            DebugLog("Current LanveTix version detected as " & CURRENT_VERSION)
        Catch ex As Exception
            MsgBox("Exception: " & ex.ToString())
        End Try

        'the only switch we accept is the device number
        Dim device As String = ""

        ' Only a single argument exactly equal to "2.8" or "3.5" is accepted; anything else falls
        ' through to the dialog.
        If args.Count = 1 AndAlso args.Item(0) = "2.8" Then
            device = args(0)
        ElseIf args.Count = 1 AndAlso args.Item(0) = "3.5" Then
            device = args(0)
        End If

        ' The dialog returns OK for 2.8 and Yes for 3.5; any other result leaves device empty, and
        ' the final Else ends the application.
        If device = "" Then
            Dim dr As Object = selectDevice.ShowDialog()
            If (dr = Windows.Forms.DialogResult.OK) Then
                device = "2.8"
            ElseIf (dr = Windows.Forms.DialogResult.Yes) Then
                device = "3.5"
            End If

        End If

        If (device = "2.8") Then

            DriverUncompressFolder = "\LCDSysInfo\Driver\AutoInstall\"
            Try
                ' The DownloadServer setting, when present, replaces the default base address.
                ' Both device branches save to the same driver.zip, which _DownloadFileCompleted
                ' reads.
                DownloadFile(GetSetting(GLOBAL_RegApp, "General", "DownloadServer", "https://downloads.vendor.example") & "/UserFiles/Driver_Install_1.0.zip", Application.StartupPath() & "/driver.zip")
            Catch ex As Exception
                MsgBox("Exception: " & ex.ToString())
            End Try
        ElseIf (device = "3.5") Then
            DriverUncompressFolder = "\LCDSysInfo2\Driver\AutoInstall\"
            Try
                DownloadFile(GetSetting(GLOBAL_RegApp, "General", "DownloadServer", "https://downloads.vendor.example") & "/UserFiles/Driver_Install_2.0.zip", Application.StartupPath() & "/driver.zip")
            Catch ex As Exception
                MsgBox("Exception: " & ex.ToString())
            End Try

        Else
            End

        End If


    End Sub
End Class
