Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports SollaRio

<TestFixture()> Public Class TelnetAndDownloaderTests
    ''' <summary>
    ''' The telnet command prefix byte, which starts every negotiation sequence below.
    ''' </summary>
    Private Const IAC As Byte = 255

    ''' <summary>A one-connection telnet server on loopback that runs the script it is given.</summary>
    Private Function StartServer(ByVal script As Action(Of NetworkStream)) As Integer
        ' Port 0 lets the system choose a free port. The port is read back from LocalEndpoint and
        ' returned before any client connects.
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim server As New Threading.Thread(Sub()
                                               Using client As TcpClient = listener.AcceptTcpClient()
                                                   client.ReceiveTimeout = 10000
                                                   script(client.GetStream)
                                               End Using
                                               ' The listener stops after its one client, so a
                                               ' second connection to this port is refused, as the
                                               ' timeout test checks.
                                               listener.Stop()
                                           End Sub)
        ' As a background thread, a script that blocks cannot keep the test process alive.
        server.IsBackground = True
        server.Start()
        Return CType(listener.LocalEndpoint, IPEndPoint).Port
    End Function

    Private Shared Function Receive(ByVal stream As NetworkStream, ByVal count As Integer) As Byte()
        Dim received(count - 1) As Byte
        Dim done As Integer = 0
        Do While done < count
            Dim read As Integer = stream.Read(received, done, count - done)
            ' Read can return fewer bytes than asked, so the loop repeats. A return of 0 means the
            ' peer closed; the loop stops and the rest of the array stays zero.
            If read = 0 Then Exit Do
            done += read
        Loop
        Return received
    End Function

    Private Shared Sub Write(ByVal stream As NetworkStream, ByVal data() As Byte)
        stream.Write(data, 0, data.Length)
    End Sub

    <Test()> Public Sub TelnetNegotiatesAndTalks()
        Dim answers As New List(Of Byte())
        Dim port As Integer = StartServer(Sub(stream)
                                              ' WILL ECHO, WILL SGA, DO TERMINAL-TYPE, DO NAWS, DO option 99, WILL BINARY, DO BINARY
                                              Write(stream, New Byte() {IAC, 251, 1, IAC, 251, 3, IAC, 253, 24, IAC, 253, 31, IAC, 253, 99, IAC, 251, 0, IAC, 253, 0})
                                              ' Each Receive waits for the exact length of the
                                              ' client's reply. This keeps the server in step with
                                              ' the client: negotiation answers, subnegotiation
                                              ' answer, login text, then the command.
                                              answers.Add(Receive(stream, 30))
                                              ' SB TERMINAL-TYPE SEND
                                              Write(stream, New Byte() {IAC, 250, 24, 1, IAC, 240})
                                              answers.Add(Receive(stream, 10))
                                              Write(stream, Encoding.ASCII.GetBytes("login: "))
                                              answers.Add(Receive(stream, 7))
                                              Write(stream, Encoding.ASCII.GetBytes("Welcome admin" & vbCrLf & "$ "))
                                              answers.Add(Receive(stream, 4))
                                              ' 4100 characters of x plus END make 4103 bytes.
                                              Write(stream, Encoding.ASCII.GetBytes(New String("x"c, 4100) & "END"))
                                          End Sub)
        Using client As New Telnet("127.0.0.1", port)
            Assert.IsTrue(client.isConnected)
            ' This Send waits for "login: " before it sends. It adds CRLF, so the server reads 7
            ' bytes.
            Assert.IsTrue(client.Send("login: ", "admin"))
            Assert.IsTrue(client.WaitFor("$ "))
            StringAssert.Contains("Welcome admin", client.GetLastResponse)
            Dim progress As New List(Of Long)
            AddHandler client.progress, Sub(downloaded) progress.Add(downloaded)
            client.CaptureProgress = True
            Assert.IsTrue(client.Send("ls"))
            Assert.IsTrue(client.WaitFor("END"))
            ' With capture on, progress is reported at 2000 and 4000 bytes. It is reported once
            ' more at the end as the negative total, -4103.
            CollectionAssert.AreEqual(New Long() {2000, 4000, -4103}, progress)
        End Using
        ' The client's replies to the server's offers, compared byte for byte.
        CollectionAssert.AreEqual(New Byte() {IAC, 254, 1, IAC, 253, 3, IAC, 251, 24, IAC, 251, 31, IAC, 250, 31, 0, 80, 0, 25, IAC, 240, IAC, 252, 99, IAC, 254, 0, IAC, 252, 0}, answers(0))
        CollectionAssert.AreEqual(New Byte() {IAC, 250, 24, 0, 65, 78, 83, 73, IAC, 240}, answers(1))
        Assert.AreEqual("admin" & vbCrLf, Encoding.ASCII.GetString(answers(2)))
        Assert.AreEqual("ls" & vbCrLf, Encoding.ASCII.GetString(answers(3)))
    End Sub

    <Test()> Public Sub TelnetTimesOutAndWaitForAllReadsEverything()
        Dim port As Integer = StartServer(Sub(stream)
                                              Write(stream, Encoding.ASCII.GetBytes("ready" & vbCrLf))
                                              Receive(stream, 7)
                                              Write(stream, Encoding.ASCII.GetBytes("one" & vbCrLf & "two" & vbCrLf))
                                          End Sub)
        Using client As New Telnet("127.0.0.1", port)
            Assert.IsTrue(client.WaitFor("ready"))
            ' A timeout of 1 makes the wait for text that never comes fail quickly, and sets
            ' HasTimedOut.
            client.Timeout = 1
            Assert.IsFalse(client.WaitFor("never"))
            Assert.IsTrue(client.HasTimedOut)
            ' This Send first waits for "ready", which was already read, and returns False. After
            ' HasTimedOut is cleared, the plain Send succeeds; "hello" plus CRLF is the 7 bytes
            ' the server waits for before it sends its two lines.
            Assert.IsFalse(client.Send("ready", "hello"))
            client.HasTimedOut = False
            Assert.IsTrue(client.Send("hello"))
            ' WaitForAll collects both lines the server sent into the last response.
            Assert.IsTrue(client.WaitForAll(300))
            Assert.AreEqual("one" & vbCrLf & "two" & vbCrLf, client.GetLastResponse)
        End Using
        ' The server accepted only one client, so this new connection is not made.
        Assert.IsFalse(New Telnet("127.0.0.1", port).isConnected)
    End Sub

    <Test()> Public Sub URLDownloaderReportsProgressThePageAndErrors()
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim site As String = "http://127.0.0.1:" & CType(listener.LocalEndpoint, IPEndPoint).Port & "/"
        ' Starting and stopping a TcpListener on port 0 finds a free port for the HttpListener
        ' prefix.
        listener.Stop()
        Dim web As New HttpListener
        web.Prefixes.Add(site)
        web.Start()
        Dim text As String = New String("p"c, 20000)
        Dim server As New Threading.Thread(Sub()
                                               Do
                                                   Dim context As HttpListenerContext = web.GetContext()
                                                   ' Only /page.html has a body, with its length set.
                                                   ' Every other path gets 404 and no body.
                                                   If context.Request.Url.AbsolutePath = "/page.html" Then
                                                       Dim body() As Byte = Encoding.ASCII.GetBytes(text)
                                                       context.Response.ContentLength64 = body.Length
                                                       context.Response.OutputStream.Write(body, 0, body.Length)
                                                   Else
                                                       context.Response.StatusCode = 404
                                                   End If
                                                   context.Response.Close()
                                               Loop
                                           End Sub)
        server.IsBackground = True
        server.Start()

        ' As in the program, the downloader starts on a window's thread, so its events come back
        ' there in order.
        Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext)
        Dim downloader As New URLDownloader
        Dim statuses As New List(Of String)
        AddHandler downloader.Status, Sub(status, data) statuses.Add(status.ToString & " " & data)
        ' DownloadAsString returns DOWNLOADING at once. The page arrives later through Status
        ' events, so the message loop is pumped while waiting.
        Assert.AreEqual(URLDownloader.DownloaderResponse.DOWNLOADING, downloader.DownloadAsString(site & "page.html"))
        Assert.IsTrue(PumpUntil(Function() statuses.Any(Function(s) s.StartsWith("FINISHED")), 10))
        ' The first event carries a number after DOWNLOADING. The last one is FINISHED followed by
        ' the whole 20000-character page.
        StringAssert.IsMatch("^DOWNLOADING \d+$", statuses(0))
        Assert.AreEqual("FINISHED " & text, statuses.Last)

        statuses.Clear()
        downloader.DownloadAsString(site & "missing.html")
        ' A 404 is reported as ERRORDOWNLOADING with empty data.
        Assert.IsTrue(PumpUntil(Function() statuses.Contains("ERRORDOWNLOADING "), 10))
        ' Text that is not a URL is refused at once with BADPAGE.
        Assert.AreEqual(URLDownloader.DownloaderResponse.BADPAGE, downloader.DownloadAsString("no page at all"))
        web.Stop()
    End Sub
End Class
