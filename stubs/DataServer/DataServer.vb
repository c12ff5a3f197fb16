' Stand-in for the data server, which is another program and can't be had here. It answers the SOAP
' call ProcessPackage of WEBDataServer.asmx on localhost and serves the files of
' <folder>/<INSTANCE>/<PathCode>/, in the package format of src/GrialDataClient.vb.
' Start: mono DataServer.exe PORT FOLDER SITEID
Module DataServer
    Const Ns = "http://www.dranevio.com/"

    Sub Main(ByVal args() As String)
        Dim Listener As New HttpListener
        Listener.Prefixes.Add("http://localhost:" & args(0) & "/")
        Listener.Start()
        Console.WriteLine("Data server stand-in at http://localhost:" & args(0) & "/WEBDataServer.asmx, folder " & args(1) & ", site " & args(2))
        Do
            Dim Context = Listener.GetContext()
            If Context.Request.HttpMethod = "POST" And Context.Request.Url.AbsolutePath.EndsWith("WEBDataServer.asmx") Then
                Dim Pk = XDocument.Load(Context.Request.InputStream).Descendants(XName.Get("pk", Ns)).First().Value
                Dim Result = Encoding.UTF8.GetBytes(Answer(Encoding.UTF8.GetString(Convert.FromBase64String(Pk)), args(1), args(2)))
                Dim Body = Encoding.UTF8.GetBytes("<?xml version=""1.0"" encoding=""utf-8""?><soap:Envelope xmlns:soap=""http://schemas.xmlsoap.org/soap/envelope/""><soap:Body>" &
                    "<ProcessPackageResponse xmlns=""" & Ns & """><ProcessPackageResult>" & Convert.ToBase64String(Result) & "</ProcessPackageResult></ProcessPackageResponse></soap:Body></soap:Envelope>")
                Context.Response.ContentType = "text/xml; charset=utf-8"
                Context.Response.OutputStream.Write(Body, 0, Body.Length)
            Else
                Context.Response.StatusCode = 404
            End If
            Context.Response.Close()
        Loop
    End Sub

    ' One package: call;INSTANCE;PathCode;file[;pos;size]. The answer: "OK;value", "NOTFOUND;message" or "ERROR;message".
    Function Answer(ByVal Package As String, ByVal Folder As String, ByVal SiteID As String) As String
        Dim f = Package.Split(";"c)
        If f(0) = "GetSite" Then Return "OK;" & SiteID
        Dim FileName = Path.Combine(Folder, f(1), f(2), f(3))
        If Not File.Exists(FileName) Then Return "NOTFOUND;File not found: " & f(1) & "/" & f(2) & "/" & f(3)
        Try
            Select Case f(0)
                Case "GetFileLen"
                    Return "OK;" & New FileInfo(FileName).Length
                Case "GetFileDTM"
                    ' To the second: Mono sets a copy's time only to the microsecond, so a finer one would never match.
                    Return "OK;" & (File.GetLastWriteTimeUtc(FileName).Ticks \ TimeSpan.TicksPerSecond) * TimeSpan.TicksPerSecond
                Case "FileXFer_Get"
                    Using s = File.OpenRead(FileName)
                        Dim Data(CInt(f(5)) - 1) As Byte
                        s.Seek(CLng(f(4)), SeekOrigin.Begin)
                        Return "OK;" & Convert.ToBase64String(Data, 0, s.Read(Data, 0, Data.Length))
                    End Using
                Case "KillRemoteFile"
                    File.Delete(FileName)
                    Return "OK;"
            End Select
            Return "ERROR;Unknown call " & f(0)
        Catch ex As Exception
            Return "ERROR;" & ex.Message
        End Try
    End Function
End Module
