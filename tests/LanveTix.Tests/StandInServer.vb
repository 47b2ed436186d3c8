Imports System.Net

''' <summary>
''' A static web server on 127.0.0.1 serving files from memory, as the stand-in servers do, with the
''' program's server setting pointed at it until disposed.
''' </summary>
Public Class StandInServer
    Implements IDisposable

    Public Files As New Dictionary(Of String, Byte())
    Public Requests As New List(Of String)
    Public ReadOnly Url As String
    Private ReadOnly listener As New HttpListener
    Private ReadOnly serverSetting As Setting

    Public Sub New(ByVal setting As String)
        ' Binding to port 0 lets the OS pick a free port. The probe is stopped so that the
        ' HttpListener can take that port at the URL built from it.
        Dim probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Url = "http://127.0.0.1:" & CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        ' HttpListener prefixes must end in "/", so every path under the URL is served.
        listener.Prefixes.Add(Url & "/")
        listener.Start()
        ' Only one accept is pending at a time, and Serve starts the next one.
        listener.BeginGetContext(AddressOf Serve, Nothing)
        ' The setting is pointed at the URL only once the listener is accepting.
        serverSetting = New Setting(setting, Url)
    End Sub

    Private Sub Serve(ByVal result As IAsyncResult)
        ' Dispose closes the listener. The callback still pending then throws
        ' ObjectDisposedException or HttpListenerException, which are swallowed so that no test
        ' fails on shutdown.
        Try
            Dim context = listener.EndGetContext(result)
            ' The next accept is started before this response is written, so requests arriving
            ' meanwhile are queued.
            listener.BeginGetContext(AddressOf Serve, Nothing)
            ' The key includes the query string: "/updater/updater.php?beta=abc" and
            ' "/updater/updater.php" are different entries in Files.
            Dim path = context.Request.Url.PathAndQuery
            ' Callbacks run on thread-pool threads while tests read Requests, hence the lock.
            SyncLock Requests
                Requests.Add(path)
            End SyncLock
            If Files.ContainsKey(path) Then
                context.Response.ContentLength64 = Files(path).Length
                context.Response.OutputStream.Write(Files(path), 0, Files(path).Length)
            Else
                ' A path not in Files gets a 404 with an empty body.
                context.Response.StatusCode = 404
            End If
            context.Response.Close()
        Catch ex As ObjectDisposedException
        Catch ex As HttpListenerException
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        listener.Close()
        serverSetting.Dispose()
    End Sub

End Class

''' <summary>One of the programs' settings (rtss_window/General), set until disposed.</summary>
Public Class Setting
    Implements IDisposable

    Private ReadOnly name As String
    Private ReadOnly previous As String

    Public Sub New(ByVal name As String, ByVal value As String)
        Me.name = name
        ' The default "" makes a missing setting and an empty one alike. Both are deleted on
        ' Dispose rather than saved back.
        previous = GetSetting("rtss_window", "General", name, "")
        SaveSetting("rtss_window", "General", name, value)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If previous = "" Then DeleteSetting("rtss_window", "General", name) Else SaveSetting("rtss_window", "General", name, previous)
    End Sub

End Class
