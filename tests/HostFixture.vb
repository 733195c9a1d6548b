''' <summary>
''' Starts the program as its README does (start.sh: fastcgi-mono-server4 behind nginx) on free loopback
''' ports and a scratch copy of the site and its data, once for all the tests; stops it by its PID.
''' </summary>
Public Class HostFixture
    Implements IDisposable

    Public ReadOnly Scratch As String = Path.Combine(Path.GetTempPath(), "security-tests-" & Guid.NewGuid().ToString("N"))
    Public ReadOnly PageUrl As String
    Private ReadOnly root As String = Path.GetDirectoryName(GetType(HostFixture).Assembly.Location)
    Private ReadOnly host As Process

    Public Sub New()
        Do Until File.Exists(Path.Combine(root, "start.sh"))
            root = Path.GetDirectoryName(root.TrimEnd("/"c))
        Loop
        Dim port As Integer = FreePort()
        PageUrl = "http://127.0.0.1:" & port & "/admin/passwordresetportal/users/edit.aspx"
        Directory.CreateDirectory(Scratch)
        Dim info As New ProcessStartInfo("bash", "-c ""exec ./start.sh > \""$SCRATCH/start.log\"" 2>&1""") With {.WorkingDirectory = root, .UseShellExecute = False}
        info.EnvironmentVariables("PORT") = port.ToString()
        info.EnvironmentVariables("SCRATCH") = Scratch
        host = Process.Start(info)
        Dim deadline As DateTime = DateTime.Now.AddMinutes(3)
        Do
            Threading.Thread.Sleep(500)
            Try
                WebPage.Open(PageUrl & "?id=pbrown")
                Exit Do
            Catch ex As Exception When DateTime.Now < deadline AndAlso Not host.HasExited
            End Try
        Loop
    End Sub

    ''' <summary>
    ''' A loopback port that is free, with the next one (the host's) free too.
    ''' </summary>
    Private Shared Function FreePort() As Integer
        Do
            Dim listener As New Sockets.TcpListener(IPAddress.Loopback, 0)
            listener.Start()
            Dim port As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
            listener.Stop()
            Try
                Dim nextOne As New Sockets.TcpListener(IPAddress.Loopback, port + 1)
                nextOne.Start()
                nextOne.Stop()
                Return port
            Catch ex As Sockets.SocketException
            End Try
        Loop
    End Function

    Public Function DataFile(name As String) As String
        Return Path.Combine(Scratch, "site", "App_Data", name)
    End Function

    ''' <summary>
    ''' Puts the shipped data back (the page reads its files on every request).
    ''' </summary>
    Public Sub ResetData()
        File.Copy(Path.Combine(root, "stubs", "DirectoryStandIn", "sample-directory.xml"), DataFile("directory.xml"), True)
        File.Copy(Path.Combine(root, "site", "App_Data", "portal.xml"), DataFile("portal.xml"), True)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Process.Start("kill", host.Id.ToString()).WaitForExit()
        host.WaitForExit(30000)
        Directory.Delete(Scratch, True)
    End Sub
End Class

<CollectionDefinition("Host")>
Public Class HostCollection
    Implements ICollectionFixture(Of HostFixture)
End Class
