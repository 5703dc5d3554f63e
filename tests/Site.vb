Imports System.Net
Imports System.Net.Sockets

''' <summary>Runs the reservation-site stand-in (stubs/site) on a free port for one test.</summary>
Friend Class Site
    Implements IDisposable

    Public ReadOnly Url As String
    Private ReadOnly Server As Process

    Public Sub New()
        ' Port 0 makes the system pick a free port; the probe is stopped so the site process can
        ' bind that same port.
        Dim Probe As New TcpListener(IPAddress.Loopback, 0)
        Probe.Start()
        Dim Port As Integer = CType(Probe.LocalEndpoint, IPEndPoint).Port
        Probe.Stop()
        Url = "http://127.0.0.1:" & Port & "/"
        Dim Info As New ProcessStartInfo("mono", """" & IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "site.exe") & """ " & Port)
        Info.UseShellExecute = False
        Info.RedirectStandardOutput = True
        Server = Process.Start(Info)
        ' The site prints this line only after its listener has started, so once the constructor
        ' returns, requests can go to Url.
        Assert.StartsWith("listening on", Server.StandardOutput.ReadLine())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The server loops forever and has no stop request, so the process is killed and waited
        ' on.
        Server.Kill()
        Server.WaitForExit()
    End Sub
End Class
