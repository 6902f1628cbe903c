' Starts the site with the README's start command (run.sh) on a free loopback port, and stops
' the processes it started when the tests are done.
Public Class Site
    Implements IDisposable

    Public Shared ReadOnly Root As String = Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "../../../.."))
    Public ReadOnly Address As String
    Private ReadOnly Server As Process

    Public Sub New()
        ' Port 0 lets the system pick a free port, which is released again so the site can bind
        ' it.
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        Address = $"http://127.0.0.1:{port}/login.aspx"
        Dim start As New ProcessStartInfo("bash", Path.Combine(Root, "run.sh"))
        start.Environment("PORT") = port.ToString()
        Server = Process.Start(start)
        Using client As New HttpClient
            For attempt = 1 To 180
                Try
                    ' Connection failures come wrapped in AggregateException from .Result and are
                    ' ignored while the site starts, for up to 180 one-second tries.
                    If client.GetAsync(Address).Result.IsSuccessStatusCode Then Return
                Catch ex As AggregateException
                End Try
                Thread.Sleep(1000)
            Next
        End Using
        ' The constructor is about to throw, so no fixture instance exists whose Dispose could
        ' stop the process later.
        Dispose()
        Throw New TimeoutException("The site did not answer at " & Address)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Server.Kill(entireProcessTree:=True)
        Server.WaitForExit()
    End Sub
End Class
