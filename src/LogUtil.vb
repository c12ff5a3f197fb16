Option Compare Text
Imports System.IO
Imports System.Reflection
Module LogUtil
    Public LogFile As String
    ''' <summary>
    ''' Uses the system directory when no local application data path is returned, and makes sure
    ''' the folder exists.
    ''' </summary>
    Public Function AppDataDir() As String
        Dim ret As String = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
        If ret = "" Then ret = Environment.SystemDirectory
        ret = Path.Combine(ret, "GrialNET4")

        CheckMakeDir(ret)
        Return ret
    End Function

    ''' <summary>
    ''' Errors are swallowed so logging cannot throw; the first call sets up a log under AppDataDir,
    ''' and SetLogFile's own Log calls do not recurse because LogFile is assigned before them.
    ''' </summary>
    Public Sub Log(ByVal Que As String, ByVal Dato As String)
        On Error Resume Next
        If LogFile Is Nothing Then SetLogFile(AppDataDir(), My.Application.Info.AssemblyName)
        My.Computer.FileSystem.WriteAllText(LogFile, Que & ": " & Dato & vbCrLf, True)
    End Sub

    Public Sub SetLogFile(ByVal aPath As String, ByVal AppName As String)
        LogFile = Path.Combine(aPath, AppName & ".log")
        If Dir$(LogFile) <> "" Then
            On Error Resume Next
            ' A log larger than 64 KB (&H10000) is deleted, so it starts over instead of growing
            ' without limit.
            If FileLen(LogFile) > &H10000 Then
                Kill(LogFile)
            End If
        End If
        Log("----------", "------------")
        Log("Start v3", Now)
    End Sub

End Module
