''' <summary>
''' Tests DSDownloader end to end against the DataServer.exe process run by the shared
''' DataServerFixture. xUnit builds this class anew for each test, so every test gets a fresh
''' downloader connected to instance PROD, while the fixture and its server last for the whole
''' class. Files are made with ServerFile under PROD/X, so every call uses path code "X".
''' </summary>
Public Class DownloadTests
    Implements IClassFixture(Of DataServerFixture)
    Private ReadOnly Server As DataServerFixture
    ''' <summary>
    ''' The labels and progress bars let DSDownloader report progress, which the tests then read
    ''' from KbInfo and Progress.
    ''' </summary>
    Private ReadOnly DS As New DSDownloader With {.TextInfo = New Label, .KbInfo = New Label, .MainProgress = New ProgressBar, .Progress = New ProgressBar}

    Public Sub New(ByVal Server As DataServerFixture)
        Me.Server = Server
        DS.Connect("http://localhost:" & Server.Port & "/PROD")
    End Sub

    <Fact>
    Public Sub ConnectGetsSiteAndInstallDir()
        Assert.Equal(DataServerFixture.SiteID, DS.SiteID)
        Assert.Equal(Path.Combine(Server.Folder, "home", "GrialNET4", DataServerFixture.SiteID, "PROD"), DS.LocalInstallDir)
        Assert.True(Directory.Exists(DS.LocalTempDir))
        Dim Local As New DSDownloader
        Local.Connect("(local server):" & Server.Port & "/PROD")
        Assert.Equal(DataServerFixture.SiteID, Local.SiteID)
    End Sub

    <Fact>
    Public Sub GetRemoteFileLenHandsBackTheLength()
        Server.ServerFile("len.bin", 5000)
        Dim Length As Int64
        Assert.True(DS.GetRemoteFileLen("X", "len.bin", Length))
        Assert.Equal(5000L, Length)
    End Sub

    <Fact>
    Public Sub RetrieveFileDownloadsInBlocks()
        Dim Source = Server.ServerFile("big.bin", 100000)
        DS.RetrieveFile("X", "big.bin", DS.LocalTempDir)
        Assert.Equal(File.ReadAllBytes(Source), File.ReadAllBytes(Path.Combine(DS.LocalTempDir, "big.bin")))
        ' 100000 bytes are 97.66 KiB, shown as "98 Kb", and the progress bar ends full at 100.
        Assert.Equal("98 Kb", DS.KbInfo.Text)
        Assert.Equal(100, DS.Progress.Value)
    End Sub

    <Fact>
    Public Sub InstallModuleDownloadsOnlyANewerVersion()
        Dim Source = Server.ServerFile("mod.exe", 3000)
        Dim Installed = Path.Combine(DS.LocalInstallDir, "mod.exe")
        DS.InstallModule("mod.exe")
        Assert.Equal(File.ReadAllBytes(Source), File.ReadAllBytes(Installed))

        ' The overwritten copy has a write time no older than the server file, so the second
        ' install must leave it alone. Moving the server file a minute later then makes the third
        ' install fetch it again.
        File.WriteAllText(Installed, "local copy")
        DS.InstallModule("mod.exe")
        Assert.Equal("local copy", File.ReadAllText(Installed))

        File.SetLastWriteTimeUtc(Source, File.GetLastWriteTimeUtc(Installed).AddMinutes(1))
        DS.InstallModule("mod.exe")
        Assert.Equal(File.ReadAllBytes(Source), File.ReadAllBytes(Installed))
    End Sub

    <Fact>
    Public Sub KillRemoteFileDeletesOnTheServer()
        Dim Source = Server.ServerFile("old.bin", 10)
        DS.KillRemoteFile("X", "old.bin")
        Assert.False(File.Exists(Source))
    End Sub

    <Fact>
    Public Sub ErrorsRaise()
        ' The missing file and the host name with a space fail with the downloader's own messages,
        ' while the closed port 1 surfaces as a WebException.
        Assert.Equal("Archivo no hallado PROD/%X, File: none.exe", Assert.ThrowsAny(Of Exception)(Sub() DS.DownloadLastVersion("X", "none.exe", DS.LocalInstallDir)).Message)
        Assert.Equal("Cannot contact Data Server at http://bad host/PROD", Assert.ThrowsAny(Of Exception)(Sub() DS.Connect("http://bad host/PROD")).Message)
        Assert.Throws(Of WebException)(Sub() DS.Connect("http://localhost:1/PROD"))
    End Sub

    <Fact>
    Public Sub CancelLeavesNoPartialFile()
        Server.ServerFile("cancel.bin", 100000)
        ' Setting Cancel on the first change of the status text stops the transfer midway, and the
        ' test then requires the partial file to be gone.
        AddHandler DS.TextInfo.TextChanged, Sub() DS.Cancel = True
        Assert.Equal("Cancelled by the user", Assert.ThrowsAny(Of Exception)(Sub() DS.RetrieveFile("X", "cancel.bin", DS.LocalTempDir)).Message)
        Assert.False(File.Exists(Path.Combine(DS.LocalTempDir, "cancel.bin")))
    End Sub

    <Fact>
    Public Sub StartInstallsAndLaunchesUpdateGrial()
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "UpdateGrial.exe"), Path.Combine(Server.Folder, "PROD", "X", "UpdateGrial.exe"))
        ' Start takes its server from its own file name, so "Start.localhost(PORT).exe" points it
        ' at this server with the default instance PROD.
        Dim Exe = Path.Combine(Server.Folder, "Start.localhost(" & Server.Port & ").exe")
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Start.exe"), Exe)
        Dim Info As New ProcessStartInfo("mono", """" & Exe & """") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        ' Makes Mono ignore differences in path case and separators.
        Info.EnvironmentVariables("MONO_IOMAP") = "all"
        Using Program = Process.Start(Info)
            If Not Program.WaitForExit(60000) Then Program.Kill()
            Assert.Contains("UpdateGrial http://localhost:" & Server.Port & "/PROD", Program.StandardOutput.ReadToEnd())
        End Using
        ' Start must log its launch in Start.log inside the install folder.
        Assert.Contains("Shell: ", File.ReadAllText(Path.Combine(DS.LocalInstallDir, "Start.log")))
    End Sub
End Class
