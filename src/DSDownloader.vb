Option Compare Text
Imports System.IO

Public Class DSDownloader
    ''' <summary>
    ''' TextInfo, KbInfo, MainProgress and Progress are used by RetrieveFile and InstallModule with
    ''' no null checks, so a caller must assign them before calling either; Start sets them right
    ''' after Connect.
    ''' </summary>
    Public TextInfo As Control
    Public KbInfo As Control
    Public MainProgress As ProgressBar
    Public Progress As ProgressBar
    ''' <summary>
    ''' Cancel is cleared at the start of every RetrieveFile and checked after each block; setting
    ''' it from a UI event aborts the transfer with an error, and the partial file is then deleted.
    ''' </summary>
    Public Cancel As Boolean = False

    Public DataClient As GrialDataClient

    Public LocalInstallDir As String
    Public LocalTempDir As String

    Public Call_DestinationFrame As String

    Public LastErrorNum As Integer
    Public LastError As String
    Private LastEXEModule, ExeParams As String


    Private ModoF5 As Boolean

    Public SiteID As String
    Private mServerLocation As String
    Public ReadOnly Property ServerLocation() As String
        Get
            Return mServerLocation
        End Get
    End Property

    ''' <summary>
    ''' Order matters here: the client must exist before GetSite and DBInstance are read, and both
    ''' directories are built from them as AppDataDir()\SiteID\DBInstance with a TEMP subfolder.
    ''' </summary>
    Public Sub Connect(ByVal aServerLocation)
        mServerLocation = aServerLocation
        CreateDataClient()

        SiteID = Me.DataClient.GetSite()

        LocalInstallDir = Path.Combine(AppDataDir(), Path.Combine(SiteID, Me.DataClient.DBInstance))
        CheckMakeDir(LocalInstallDir)

        LocalTempDir = Path.Combine(LocalInstallDir, "TEMP")
        CheckMakeDir(LocalTempDir)
    End Sub
    Public Sub Disconnect()
        DataClient = Nothing
    End Sub

    Private Sub GetLocalDirs()
    End Sub

    ''' <summary>
    ''' A failure while creating or initialising the client is raised again as a single error that
    ''' names the server.
    ''' </summary>
    Private Sub CreateDataClient()
        On Error GoTo L0
        DataClient = New GrialDataClient
        DataClient.Init(ServerLocation)
        Exit Sub
L0:
        Err.Raise(5, "Connect", "Cannot contact Data Server at " & ServerLocation)
    End Sub
    ''' <summary>
    ''' Every public operation calls this first, so after Disconnect it raises a clear error instead
    ''' of using a null client.
    ''' </summary>
    Private Sub CheckDataClient()
        If DataClient Is Nothing Then Err.Raise(5, , "Session is not opened")
    End Sub
    ''' <summary>
    ''' A failed lookup that still reports length 0 is returned as success with FileLen 0; only a
    ''' failure with a nonzero length raises, carrying the server's message.
    ''' </summary>
    Public Function GetRemoteFileLen(ByVal PathCode As String, ByVal SourceFName As String, ByRef FileLen As Int64) As Boolean
        Dim errMsg As String = ""
        CheckDataClient()
        Dim s As Int64
        If DataClient.GetFileLen(PathCode, SourceFName, s, errMsg) Then
            GetRemoteFileLen = True
            FileLen = s
        ElseIf s = 0 Then
            GetRemoteFileLen = True
            FileLen = 0
        Else
            GetRemoteFileLen = False
            Err.Raise(5, "DataServer.GetFileLen", errMsg)
        End If
    End Function
    ''' <summary>
    ''' Streams the remote file to DestPath\SourceFName in fixed-size blocks. Any existing copy is
    ''' deleted first, and the Finally block deletes the destination again unless every block
    ''' arrived.
    ''' </summary>
    Public Sub RetrieveFile(ByVal PathCode As String, ByVal SourceFName As String, ByVal DestPath As String)
        CheckDataClient()
        Dim RetrievedOK As Boolean = False
        Dim DestFname As String = ""
        Dim sw As FileStream = Nothing
        Dim rate As String = ""
        Try
            Dim ec As String = ""
            Dim data() As Byte = Nothing
            Cancel = False
            DestFname = Path.Combine(DestPath, SourceFName)
            KillSafe(DestFname)

            Dim Length As Int64
            If Not DataClient.GetFileLen(PathCode, SourceFName, Length, ec) Then
                LogUtil.Log("Error en DataClient.GetFileLen", ec)
                Err.Raise(5, "DataClient.GetFileLen", ec)
            End If
            Me.TextInfo.Text = "Descargando " & WithoutExtension(Replace(SourceFName, "GrialControlesNET.txt", "Config"))
            ' Adds one to the whole kilobytes: 70000 bytes gives 70000\1024 = 68, shown as 69 Kb,
            ' and an exact 2048 also shows 3 Kb.
            Me.KbInfo.Text = (Length \ 1024 + 1) & " Kb"

            Me.TextInfo.Refresh()

            Dim Pos As Int64 = 0
            Me.Progress.Value = 0

            LogUtil.Log("RetrieveFile", SourceFName & " -> " & DestPath)
            Dim t0 = Now

            Dim BlockSize As Int64
            Try
                ' Block size comes from the registry with a 32 KB default; a read failure or a
                ' value under 512 also falls back to 32 KB.
                BlockSize = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\Software\Grial\Download", "BlockSize", 32 * 1024)
            Catch ex As Exception
                BlockSize = 32 * 1024
            End Try
            If BlockSize < 512 Then BlockSize = 32 * 1024
            sw = File.Open(DestFname, FileMode.OpenOrCreate, FileAccess.Write, FileShare.None)

            While Pos < Length
                ' The final block is trimmed to the bytes that remain: for 70000 bytes at 32768,
                ' the blocks are 32768, 32768 and 4464.
                If Pos + BlockSize > Length Then BlockSize = Length - Pos

                DataClient.FileXFer_Get(PathCode, SourceFName, Pos, BlockSize, data, ec)
                If ec <> "OK" Then
                    Err.Raise(5, "Retrieve.File", ec)
                End If
                ' Each reply must hold exactly BlockSize bytes; a short or long block raises
                ' rather than shifting later writes.
                If UBound(data) <> BlockSize - 1 Then
                    Err.Raise(5, "File Get", "ubound(data)<>Size-1")
                End If
                sw.Seek(Pos, SeekOrigin.Begin)
                sw.Write(data, 0, data.Length)
                Pos += BlockSize
                With Me.Progress
                    .Visible = True
                    .Value = 100 * (Pos / Length)
                End With
                Dim DiffSec = Now.Subtract(t0).TotalSeconds
                If DiffSec = 0 Then DiffSec = 1
                rate = Int(Pos / 1024 / DiffSec) & " kb/s"
                ' DoEvents lets pending UI events run, which is how the Escape key handler can set
                ' Cancel in the middle of a download.
                Application.DoEvents()
                If Cancel Then Err.Raise(5, , "Cancelled by the user")
            End While
            sw.Close()
            sw.Dispose()
            sw = Nothing
            RetrievedOK = True

            LogUtil.Log("Retrieved OK ", rate)
        Finally
            If sw IsNot Nothing Then
                sw.Close()
                sw.Dispose()
            End If
            If Not RetrievedOK Then KillSafe(DestFname)
        End Try
    End Sub

    Public Sub KillRemoteFile(ByVal PathCode As String, ByVal FileName As String)
        CheckDataClient()
        DataClient.KillRemoteFile(PathCode, FileName)
    End Sub
    
    ''' <summary>
    ''' Downloads only when the local copy is missing or older than the server's timestamp. The file
    ''' lands in LocalTempDir, is stamped with the server time as its last-write time, and is then
    ''' moved into place; that stamp makes the next call see it as current.
    ''' </summary>
    Public Sub DownloadLastVersion(ByVal PathCode As String, ByVal SourceFName As String, ByVal DestPath As String)
        CheckDataClient()
        LogUtil.Log("DownloadFile", SourceFName)
        Dim dtm As Date
        Dim ec As String = ""
        LogUtil.Log("DataClient.GetFileDTM " & PathCode, SourceFName)
        ' A false result with no message becomes a 'file not found' error, so every failure of
        ' GetFileDTM raises below.
        If Not DataClient.GetFileDTM(PathCode, SourceFName, dtm, ec) And ec = "" Then
            ec = "Archivo no hallado " & DataClient.DBInstance & "/%" & PathCode
        End If

        If ec <> "" Then
            LogUtil.Log("GetFileDTM Err:" & ec, SourceFName)
            Err.Raise(5, , ec & ", File: " & SourceFName)
        End If
        LogUtil.Log("DTMEnServer", dtm.ToString)

        Dim DestFName = Path.Combine(DestPath, SourceFName)
        Dim BajarNuevaVersion = True

        If File.Exists(DestFName) Then
            If File.GetLastWriteTimeUtc(DestFName) >= dtm Then
                BajarNuevaVersion = False
            End If
        End If

        LogUtil.Log("NuevaVersion?", BajarNuevaVersion.ToString)
        If BajarNuevaVersion Then
            Dim DownOK = True
            If File.Exists(DestFName) Then
                ' The old copy must go first, because File.Move fails when the destination exists.
                If Not KillSafe(DestFName) Then
                    DownOK = False
                    ec = "Descargar nueva versión. Error borrando " & DestFName
                    Err.Raise(5, , ec & ", File: " & SourceFName)
                End If
            End If
            If DownOK Then

                RetrieveFile(PathCode, SourceFName, LocalTempDir)
                File.SetLastWriteTimeUtc(Path.Combine(Me.LocalTempDir, SourceFName), dtm)
                File.Move(Path.Combine(Me.LocalTempDir, SourceFName), DestFName)
            End If
        End If
    End Sub

    Public Sub InstallModule(ByVal ModuleName As String)
        CheckDataClient()

        LogUtil.Log("InstallModule_DataServer", ModuleName)

        MainProgress.Maximum = 1
        MainProgress.Value = 0

        LogUtil.Log("ModuleName", ModuleName)
        Dim aModuleName = ModuleName
        ' Like is case-insensitive under Option Compare Text; a name without a three-character
        ' extension gets .EXE appended, so 'Setup' becomes 'Setup.EXE' while 'lib.dll' is kept.
        If aModuleName Like "*.exe" = False And Right(ModuleName, 4) Like ".???" = False Then
            aModuleName = ModuleName & ".EXE"
        End If
        DownloadLastVersion("X", aModuleName, LocalInstallDir)
        ' MainProgress counts modules with a maximum of 1, so this marks the single module done.
        Me.MainProgress.Value = Math.Min(MainProgress.Maximum, MainProgress.Value + 1)

        Me.Progress.Value = Me.Progress.Maximum
    End Sub


End Class
