' Serves a copy of the site, on a database of its own, through the start script.
Public Class Site
    Implements IDisposable

    ''' <summary>
    ''' Shared so that tests can write extra pages into the served copy.
    ''' </summary>
    Public Shared ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "voting-site")
    Private ReadOnly server As Process

    Public Sub New()
        ' Rebuilds the copy from src and swaps in a SQLite database made from the two SQL scripts.
        ' exec makes the bash process become the start script, so server.Id is the process Dispose
        ' kills.
        Dim start As New ProcessStartInfo("bash", "-c ""rm -rf $T && cp -r src $T && rm -f $T/voting.mdb && cat src/voting.sql tests/rows.sql | sqlite3 $T/voting.mdb && exec ./start $T""")
        ' Four directories above the test's working directory is taken as the folder that holds
        ' src, tests and start.
        start.WorkingDirectory = Path.GetFullPath("../../../..")
        start.UseShellExecute = False
        start.EnvironmentVariables("T") = Root
        server = Process.Start(start)
        ' Polls once a second. After 120 failed tries the constructor returns anyway, and later
        ' fetches raise their own errors.
        For tries = 1 To 120
            Try
                Fetch("login.aspx")
                Exit For
            Catch ex As WebException
                Threading.Thread.Sleep(1000)
            End Try
        Next
    End Sub

    ' The answer's Location header, a line break, then its body.
    Public Shared Function Fetch(ByVal page As String, Optional ByVal form As String = Nothing) As String
        Dim request = CType(WebRequest.Create("http://127.0.0.1:8080/" & page), HttpWebRequest)
        ' Without a proxy, local requests go straight to the server.
        request.Proxy = Nothing
        request.AllowAutoRedirect = False
        If form IsNot Nothing Then
            request.Method = "POST"
            request.ContentType = "application/x-www-form-urlencoded"
            Using body As New StreamWriter(request.GetRequestStream())
                body.Write(form)
            End Using
        End If
        Using response = request.GetResponse(), reader As New StreamReader(response.GetResponseStream())
            ' Without a Location header this part is Nothing, so the result begins with the line
            ' break.
            Return response.Headers("Location") & vbLf & reader.ReadToEnd()
        End Using
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Sends the default signal to the start script, then waits until it has exited.
        Process.Start("kill", server.Id.ToString()).WaitForExit()
        server.WaitForExit()
    End Sub
End Class
