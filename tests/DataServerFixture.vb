' Runs the data server stand-in on a free port over a temporary folder, laid out PROD/X/<file>, with
' the local application data folder (where Start installs) inside it too.
Public Class DataServerFixture
    Implements IDisposable
    Public Const SiteID = "TESTSITE"
    ''' <summary>
    ''' Random name under the temp folder, deleted with everything in it by Dispose.
    ''' </summary>
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Public ReadOnly Port As Integer
    Private ReadOnly Server As Process

    Public Sub New()
        Directory.CreateDirectory(Path.Combine(Folder, "PROD", "X"))
        ' Puts the local application data, where DSDownloader installs, under Folder/home, as the
        ' tests expect.
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", Path.Combine(Folder, "home"))
        ' Port 0 lets the system pick a free port, released again so the server can bind it.
        Dim Listener As New TcpListener(IPAddress.Loopback, 0)
        Listener.Start()
        Port = CType(Listener.LocalEndpoint, IPEndPoint).Port
        Listener.Stop()
        Server = Process.Start("mono", String.Format("""{0}"" {1} ""{2}"" {3}", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DataServer.exe"), Port, Folder, SiteID))
        ' Waits up to about 10 seconds, 100 tries 100 ms apart, for the server to accept
        ' connections.
        For i = 1 To 100
            Try
                Using New TcpClient("localhost", Port)
                End Using
                Exit For
            Catch ex As SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
    End Sub

    Public Function ServerFile(ByVal Name As String, ByVal Length As Integer) As String
        Dim Data(Length - 1) As Byte
        Call New Random().NextBytes(Data)
        Dim FileName = Path.Combine(Folder, "PROD", "X", Name)
        File.WriteAllBytes(FileName, Data)
        Return FileName
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Server.Kill()
        Directory.Delete(Folder, True)
    End Sub
End Class
