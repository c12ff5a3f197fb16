Option Compare Text
Imports System.Text

''' <summary>
''' Client of the data server. Each call goes as one package through WEBDataServer.ProcessPackage:
''' its fields split by ";" (call, instance, path code, file name, ...), in UTF-8. The answer is
''' "OK;value", "NOTFOUND;message" or "ERROR;message"; file bytes travel in base64.
''' </summary>
Public Class GrialDataClient
    ''' <summary>
    ''' Instance name taken from the last path segment in Init and sent as the second field of every
    ''' package.
    ''' </summary>
    Public DBInstance As String
    Private Server As WEBDataServer

    ''' <summary>
    ''' ServerLocation is "http://host[:port]/INSTANCE" or "(local server)[:port]/INSTANCE".
    ''' </summary>
    Public Sub Init(ByVal ServerLocation As String)
        Dim p = InStrRev(ServerLocation, "/")
        DBInstance = Mid(ServerLocation, p + 1)
        Server = New WEBDataServer
        Server.Url = New Uri(Replace(Left(ServerLocation, p), "(local server)", "http://localhost") & "WEBDataServer.asmx").ToString
    End Sub

    ''' <summary>
    ''' Reads and writes the proxy's timeout, so Init must have run first.
    ''' </summary>
    Public Property Timeout() As Integer
        Get
            Return Server.Timeout
        End Get
        Set(ByVal value As Integer)
            Server.Timeout = value
        End Set
    End Property

    ''' <summary>
    ''' Callers compare the returned status with "OK", ignoring case under Option Compare Text, and
    ''' then use Answer as the value or message; no field may contain ";", since that is the
    ''' separator.
    ''' </summary>
    Private Function Send(ByRef Answer As String, ByVal ParamArray Fields() As String) As String
        Answer = Encoding.UTF8.GetString(Server.ProcessPackage(Encoding.UTF8.GetBytes(Join(Fields, ";"))))
        Return Extract(Answer)
    End Function

    Public Function GetSite() As String
        Dim Answer As String = ""
        If Send(Answer, "GetSite", DBInstance) <> "OK" Then Err.Raise(5, "GetSite", Answer)
        Return Answer
    End Function

    Public Function GetFileLen(ByVal PathCode As String, ByVal FileName As String, ByRef Length As Int64, ByRef ErrMsg As String) As Boolean
        Dim Answer As String = ""
        If Send(Answer, "GetFileLen", DBInstance, PathCode, FileName) <> "OK" Then
            ErrMsg = Answer
            Return False
        End If
        Length = CLng(Answer)
        Return True
    End Function

    Public Function GetFileDTM(ByVal PathCode As String, ByVal FileName As String, ByRef Dtm As Date, ByRef ec As String) As Boolean
        Dim Answer As String = ""
        Select Case Send(Answer, "GetFileDTM", DBInstance, PathCode, FileName)
            Case "OK"
                ' The value is a UTC tick count; NOTFOUND leaves ec empty so a caller can tell a
                ' missing file from a failure, though both return False.
                Dtm = New Date(CLng(Answer), DateTimeKind.Utc)
                Return True
            Case "NOTFOUND"
                ec = ""
            Case Else
                ec = Answer
        End Select
        Return False
    End Function

    Public Sub FileXFer_Get(ByVal PathCode As String, ByVal FileName As String, ByVal Pos As Int64, ByVal Size As Int64, ByRef data() As Byte, ByRef ec As String)
        Dim Answer As String = ""
        ' ec keeps "OK" only on success; any other status is replaced by the server's message.
        ec = Send(Answer, "FileXFer_Get", DBInstance, PathCode, FileName, Pos, Size)
        If ec = "OK" Then data = Convert.FromBase64String(Answer) Else ec = Answer
    End Sub

    Public Sub KillRemoteFile(ByVal PathCode As String, ByVal FileName As String)
        Dim Answer As String = ""
        If Send(Answer, "KillRemoteFile", DBInstance, PathCode, FileName) <> "OK" Then Err.Raise(5, "KillRemoteFile", Answer)
    End Sub
End Class
