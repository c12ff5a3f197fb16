Option Compare Text
Imports System.IO
Public Class Start
    Dim Instance As String = ""
    Dim ServerLocation As String = ""
    Dim DSConn As New DSDownloader
    ''' <summary>
    ''' Removes the first parenthesised group from s, trims what remains, and returns the group's
    ''' inner text: 'host(DESA)(8080)' returns 'DESA' and leaves 'host(8080)'. With no '(' it
    ''' returns an empty string and leaves s unchanged; a '(' with no later ')' raises.
    ''' </summary>
    Private Function extractEntrePars(ByRef s As String) As String
        Dim ret As String = ""

        Dim p1 = s.IndexOf("(")
        If p1 >= 0 Then
            Dim p2 = s.IndexOf(")", p1)
            If p2 > p1 Then
                ret = s.Substring(p1 + 1, p2 - p1 - 1)
                Dim s1 As String = ""
                If (p1 > 0) Then
                    s1 = s.Substring(0, p1)
                End If
                If p2 < s.Length - 1 Then
                    s1 = s1 & s.Substring(p2 + 1)
                End If
                s = s1.Trim
            Else
                Err.Raise(5, , "falta el paréntesis de cierre: " & s)
            End If
        End If

        Return ret
    End Function
    ''' <summary>
    ''' Parses the executable's own name into ServerLocation and Instance. The name runs from just
    ''' after the last '\' or '/' up to '.exe', or up to an earlier '['. The prefixes Start,
    ''' Sistemas and Integrados and a leading dot are dropped before the parenthesised groups are
    ''' taken off.
    ''' </summary>
    Private Sub parseParameters(ByVal CmdLine As String)
        Dim p1 = CmdLine.IndexOf(".exe", StringComparison.OrdinalIgnoreCase)
        Dim p2 = CmdLine.IndexOf("[")
        If (p2 > 0 And p2 < p1) Then p1 = p2

        If p1 <= 0 Then Err.Raise(5, , "Invalid server specification, '.exe' not found at " & CmdLine)

        ' InStrRev is 1-based, so as a 0-based Substring start it lands just past the separator,
        ' and 0 (no separator) starts at the beginning.
        Dim pBegExeName = InStrRev(CmdLine, "\")
        If pBegExeName = 0 Then pBegExeName = InStrRev(CmdLine, "/")

        Dim Server_Instance = CmdLine.Substring(pBegExeName, p1 - pBegExeName)
        If Server_Instance Like "Start*" Then Server_Instance = Replace(Server_Instance, "Start", "")
        If Server_Instance Like "Sistemas*" Then Server_Instance = Trim(Replace(Server_Instance, "Sistemas", ""))
        If Server_Instance Like "Integrados*" Then Server_Instance = Trim(Replace(Server_Instance, "Integrados", ""))
        If Server_Instance Like ".*" Then Server_Instance = Mid(Server_Instance, 2)

        Dim lServer = ""
        Dim lInstance = ""
        Dim lPort As Integer

        ' For 'Start.myhost(8080)(DESA)' the groups give port 8080 and then instance DESA, leaving
        ' 'myhost' as the server. At most one port (numeric, up to five characters, no dot) and
        ' one instance are allowed; a second one raises.
        Do
            Dim lPart = extractEntrePars(Server_Instance)
            If lPart = "" Then
                lServer = Server_Instance
                Exit Do
            End If
            If IsNumeric(lPart) And lPart.Length <= 5 And Not lPart.Contains(".") Then
                If lPort <> 0 Then Err.Raise(5, , "(puerto numérico) duplicado en el nombre del exe")
                lPort = Val(lPart)
            Else
                If lInstance <> "" Then Err.Raise(5, , "(INSTANCIA) duplicada en el nombre del exe")
                lInstance = lPart
            End If
        Loop

        ' An empty server name falls back to a fixed default host, and 'local server' becomes the
        ' literal '(local server)' with no scheme. The instance defaults to PROD and is always
        ' appended as the last path segment.
        If lServer = "" Then ServerLocation = "http://www.servidor.example" Else If lServer = "local server" Then ServerLocation = "(local server)" Else ServerLocation = "http://" & lServer
        If lPort <> 0 Then ServerLocation &= ":" & lPort

        If lInstance = "" Then lInstance = "PROD"
        Instance = lInstance

        ServerLocation &= "/" & Instance
    End Sub

    Private Sub Start_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim CmdLine As String = System.Environment.CommandLine
        Try
            If System.Diagnostics.Debugger.IsAttached Then
                CmdLine = "C:\Users\someuser\desktop\start.local server.exe"
                CmdLine = "C:\Users\someuser\desktop\(DESA).exe"
            End If


            parseParameters(CmdLine)
            Me.Text = "  Servidor  " & ServerLocation

            Me.MainInfo.Text = "Conectando"
            With Me.Secondary
                .Text = ""
                .Enabled = False
            End With
        Catch
            MsgBox(Err.Description, MsgBoxStyle.Critical, "Error. Revise el nombre del ejecutable: " & CmdLine)
        End Try
    End Sub

    Private Sub Start_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        ' Refresh paints the form before the blocking connect and download run on the UI thread.
        Me.Refresh()
        Try
            With DSConn
                .Connect(ServerLocation)
                Me.Text &= " (" & .SiteID & ")"
                ' Once connected, logging moves into the install directory; the progress and label
                ' controls are wired before InstallModule because RetrieveFile writes to them.
                LogUtil.SetLogFile(.LocalInstallDir, My.Application.Info.AssemblyName)

                .MainProgress = Me.MainProgressBar
                .Progress = Me.ProgressBar
                .TextInfo = Me.MainInfo
                .KbInfo = Me.KbInfo
                .DataClient.Timeout = 15000
                .InstallModule("UpdateGrial.exe")
                .Disconnect()
            End With

            ' The updater is started from the install directory with the quoted server location as
            ' its only argument, and then End terminates this launcher.
            Dim CmdLine = """" & Path.Combine(DSConn.LocalInstallDir, "UpdateGrial.exe") & """ """ & ServerLocation & """"
            LogUtil.Log("Shell", CmdLine)
            Shell(CmdLine, AppWinStyle.NormalFocus)

            End

        Catch ex As Exception
            ' On any failure the form grows and shows the log path, the install directory and the
            ' exception details, and the close button appears.
            With Me.Secondary
                .Text = "LogFile: " & LogUtil.LogFile & vbCrLf & _
                        "LocalInstallDir: " & DSConn.LocalInstallDir & vbCrLf & _
                         ex.Message & vbCrLf & _
                    "------Ex----" & vbCrLf & _
                        ex.ToString & vbCrLf & _
                    "------Inner Ex----" & vbCrLf & _
                        If(ex.InnerException IsNot Nothing, ex.InnerException.ToString, "") & vbCrLf & _
                    "------Stack Trace----" & vbCrLf & _
                         ex.StackTrace.ToString
                LogUtil.Log(ex.Message, ex.StackTrace.ToString)
                .ScrollBars = ScrollBars.Both
                .Enabled = True
            End With
            Me.Height = 600
            Me.CerrarBtn.Visible = True
        End Try
    End Sub
    Private Sub CerrarBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CerrarBtn.Click
        End
    End Sub

    Private Sub Start_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        ' Escape or Cancel only sets the flag; RetrieveFile sees it after its next DoEvents and
        ' aborts.
        If (e.KeyCode = Keys.Escape Or e.KeyCode = Keys.Cancel) Then
            DSConn.Cancel = True
        End If
    End Sub

End Class
