''' <summary>
''' Checks how Start turns its own executable name into a server location by invoking the private
''' parseParameters through reflection, then reading the private ServerLocation field.
''' </summary>
Public Class StartTests
    ' Start_Load hands the command line to parseParameters, which leaves the server in ServerLocation.
    Private Shared Function ServerLocation(ByVal CmdLine As String) As String
        Dim Form As New Start
        Try
            GetType(Start).GetMethod("parseParameters", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Form, {CmdLine})
        Catch ex As TargetInvocationException
            ' Reflection wraps whatever parseParameters throws, so the inner exception is rethrown
            ' for the message assertions below.
            Throw ex.InnerException
        End Try
        Return GetType(Start).GetField("ServerLocation", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Form)
    End Function

    <Fact>
    Public Sub ExeNamePicksServerPortAndInstance()
        ' The first parenthesised group becomes the port and the second the instance.
        Assert.Equal("http://server:8080/DESA", ServerLocation("""C:\Users\u\Desktop\Start.server(8080)(DESA).exe"""))
        Assert.Equal("(local server)/PROD", ServerLocation("/home/u/Start.local server.exe"))
        ' A bare Start.exe yields the default host with instance PROD.
        Assert.Equal("http://www.servidor.example/PROD", ServerLocation("/home/u/Start.exe"))
        Assert.Equal("http://LOCALHOST:8080/PROD", ServerLocation("C:\Users\u\Desktop\START.LOCALHOST(8080).EXE"))
    End Sub

    <Fact>
    Public Sub BadExeNamesRaise()
        ' An unclosed group or a repeated group must raise, and each message is matched on its
        ' text.
        Assert.Contains("paréntesis de cierre", Assert.ThrowsAny(Of Exception)(Function() ServerLocation("Start.server(8080.exe")).Message)
        Assert.Contains("duplicado", Assert.ThrowsAny(Of Exception)(Function() ServerLocation("Start.server(80)(81).exe")).Message)
    End Sub
End Class
