''' <summary>Starts the Evrinix server stand-in on a free port and points PelleLia's settings at it and at the
''' VSTO installer stand-in; both are built beside the tests.</summary>
Public Class StandIns
    Implements IDisposable

    Public Shared ReadOnly Folder As String = AppDomain.CurrentDomain.BaseDirectory
    Public Shared ReadOnly InstalledFolder As String = IO.Path.Combine(Folder, "Installed")
    Private ReadOnly server As Process

    Public Sub New()
        Dim freePort As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        freePort.Start()
        Dim url As String = "http://127.0.0.1:" & CType(freePort.LocalEndpoint, Net.IPEndPoint).Port & "/"
        freePort.Stop()

        server = Process.Start(New ProcessStartInfo(IO.Path.Combine(Folder, "EvrinixServer.exe"), url) With {
            .UseShellExecute = False, .RedirectStandardOutput = True})
        server.StandardOutput.ReadLine() ' its "listening" line
        Global.PelleLia.My.Settings.Server_Url = url
        Global.PelleLia.My.Settings.VSTOInstaller_Path = IO.Path.Combine(Folder, "VSTOInstaller.exe")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        server.Kill()
    End Sub
End Class

<CollectionDefinition("StandIns")>
Public Class StandInsCollection
    Implements ICollectionFixture(Of StandIns)
End Class
