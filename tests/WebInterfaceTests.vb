Imports System.IO
Imports System.Net
Imports System.Text
Imports WindowsApplication1

''' <summary>
''' The web interface on port 10406, through webController and DoWebRequest, from a plain HTTP
''' client: the program's window runs with its web interface started as Form1_Load starts it.
''' </summary>
<TestFixture()> Public Class WebInterfaceTests
    ''' <summary>
    ''' The fixed port the web interface listens on.
    ''' </summary>
    Private Const Site As String = "http://127.0.0.1:10406/"
    Private store As String
    ''' <summary>
    ''' Folder created by Device.NewMailbox for mailbox 5001. The discover test places a recording
    ''' there.
    ''' </summary>
    Private mailbox As String
    ''' <summary>
    ''' One window serves every test in this fixture, so tests that change its settings put them
    ''' back afterwards.
    ''' </summary>
    Private form As Form1

    <OneTimeSetUp()> Public Sub StartTheWebInterface()
        store = Device.NewStore()
        mailbox = Device.NewMailbox("5001", "pw")
        ' The mailbox number and password given to OpenForm1 go into the settings, which the
        ' record page reads.
        form = OpenForm1(store, "5001", "pw")
        ' webController is run on its own background thread. The setup then pumps for up to 10 s
        ' until the main page answers.
        Dim worker As New Threading.Thread(Sub() CallPrivate(form, "webController"))
        worker.IsBackground = True
        worker.Start()
        Assert.IsTrue(PumpUntil(Function() Fetch("") IsNot Nothing, 10))
    End Sub

    <OneTimeTearDown()> Public Sub CloseTheWindow()
        form.Dispose()
    End Sub

    <SetUp()> Public Sub EmptyLists()
        ' The lists would carry over between tests through the shared window, so each test starts
        ' with both lists empty.
        form.musicList.Items.Clear()
        form.messageList.Items.Clear()
    End Sub

    ''' <summary>Requests a page while the window's message loop runs; Nothing when it times out.</summary>
    Private Function Fetch(ByVal page As String, Optional ByVal upload() As Byte = Nothing, Optional ByVal seconds As Integer = 30) As Byte()
        Dim answer() As Byte = Nothing
        ' The request runs on a worker thread so that this thread, the window's own, keeps pumping
        ' messages while the server works.
        Dim worker As New Threading.Thread(Sub()
                                               Try
                                                   Dim request As HttpWebRequest = CType(WebRequest.Create(Site & page), HttpWebRequest)
                                                   request.Timeout = seconds * 1000
                                                   If upload IsNot Nothing Then
                                                       request.Method = "POST"
                                                       request.ContentType = "multipart/form-data; boundary=TestBoundary42"
                                                       request.GetRequestStream.Write(upload, 0, upload.Length)
                                                   End If
                                                   Using response As WebResponse = request.GetResponse, body As New MemoryStream
                                                       response.GetResponseStream.CopyTo(body)
                                                       answer = body.ToArray
                                                   End Using
                                               Catch ex As WebException
                                               End Try
                                           End Sub)
        worker.Start()
        ' Waits five seconds past the request timeout so the worker has finished before answer is
        ' read.
        PumpUntil(Function() Not worker.IsAlive, seconds + 5)
        Return answer
    End Function

    Private Function Page(ByVal name As String) As String
        ' Page expects an answer: a Nothing from Fetch makes GetString throw, which fails the
        ' test.
        Return Encoding.UTF8.GetString(Fetch(name))
    End Function

    ''' <summary>The form's POST as a browser sends it: the file under the input named "file".</summary>
    Private Shared Function Upload(ByVal fileName As String, ByVal data() As Byte, Optional ByVal type As String = "audio/wav") As Byte()
        Dim body As New MemoryStream
        ' The boundary matches the one Fetch sets in Content-Type. The tail closes the body with
        ' that boundary followed by two dashes.
        Dim head() As Byte = Encoding.ASCII.GetBytes("--TestBoundary42" & vbCrLf & "Content-Disposition: form-data; name=""file""; filename=""" & fileName & """" & vbCrLf & "Content-Type: " & type & vbCrLf & vbCrLf)
        Dim tail() As Byte = Encoding.ASCII.GetBytes(vbCrLf & "--TestBoundary42--" & vbCrLf)
        body.Write(head, 0, head.Length)
        body.Write(data, 0, data.Length)
        body.Write(tail, 0, tail.Length)
        Return body.ToArray
    End Function

    <Test()> Public Sub MainPageAndLogo()
        Dim main As String = Page("")
        For Each link As String In New String() {"GO_ADDSONG", "GO_ADDMESSAGE", "GO_REMSONG", "GO_REMMESSAGE", "GO_ORDERMUSIC", "GO_ORDERMESSAGE", "CMD_STARTMUSIC", "CMD_STOPMUSIC", "CMD_DISCOVER", "GO_RECORD", "GO_SCRIPTGEN", "nbxohmlogo.jpg"}
            StringAssert.Contains("""" & link & """", main)
        Next
        ' The logo is served byte for byte the same as the file in the working folder.
        CollectionAssert.AreEqual(File.ReadAllBytes("nbxohmlogo.jpg"), Fetch("nbxohmlogo.jpg"))
        ' Only this computer reaches it: another address of the machine is refused.
        Assert.Catch(Of WebException)(Sub() WebRequest.Create("http://127.0.0.2:10406/").GetResponse())
    End Sub

    <Test()> Public Sub UploadedSongsAndMessagesAreStoredAndListed()
        ' Each upload's bytes are compared with the stored file, so the body must be stored
        ' unchanged.
        Dim song() As Byte = Device.Wav(3001, 7)
        StringAssert.Contains("name=""file""", Page("GO_ADDSONG"))
        ' The page returned after the upload links back to the add song page.
        StringAssert.Contains("<a href=""GO_ADDSONG"">", Encoding.UTF8.GetString(Fetch("upload", Upload("tune.wav", song))))
        CollectionAssert.AreEqual(song, File.ReadAllBytes(store & "tune.wav"))
        CollectionAssert.AreEqual(New String() {"tune.wav"}, form.musicList.Items)

        Dim message() As Byte = Device.Wav(1500, 8)
        StringAssert.Contains("enctype=""multipart/form-data""", Page("GO_ADDMESSAGE"))
        ' After the add message page, the same upload address puts the file in the message list
        ' instead, as the list checks show.
        Fetch("upload", Upload("hello.wav", message))
        CollectionAssert.AreEqual(message, File.ReadAllBytes(store & "hello.wav"))
        CollectionAssert.AreEqual(New String() {"hello.wav"}, form.messageList.Items)

        ' A file that the browser labels otherwise is stored too; with no file chosen the page comes again.
        Dim other() As Byte = Device.Wav(900, 9)
        Fetch("upload", Upload("other.wma", other, "application/octet-stream"))
        CollectionAssert.AreEqual(other, File.ReadAllBytes(store & "other.wma"))
        ' With an empty file name and body, the add page comes back and the message list keeps
        ' only its two files.
        StringAssert.Contains("enctype=""multipart/form-data""", Encoding.UTF8.GetString(Fetch("upload", Upload("", New Byte() {}, "application/octet-stream"))))
        CollectionAssert.AreEqual(New String() {"hello.wav", "other.wma"}, form.messageList.Items)
    End Sub

    Private Sub AddSongs(ByVal list As ListBox, ByVal ParamArray names() As String)
        For Each name As String In names
            ' 240000 at the 8000 per second that Stored uses is 30 s, long enough to keep playing
            ' through a test.
            File.WriteAllBytes(store & name, Device.Wav(240000))
            list.Items.Add(name)
        Next
    End Sub

    <Test()> Public Sub RemovingThePlayingSongPlaysTheNext()
        AddSongs(form.musicList, "a.wav", "b.wav", "c.wav")
        AddSongs(form.messageList, "m.wav", "n.wav")
        ' Tab 1 is selected before play, as the start command does on its own in a later test.
        form.TabControl1.SelectedIndex = 1
        form.musicList.SelectedIndex = 0
        CallPrivate(form, "PlayButton_Click", form.PlayButton, EventArgs.Empty)
        Assert.AreEqual(store & "a.wav", form.wmp.URL)

        StringAssert.Contains("<a href=""CMD_REMSONG_a.wav"">a.wav</a>", Page("GO_REMSONG"))
        ' Removing the song that is playing moves the player on to the next song.
        Page("CMD_REMSONG_a.wav")
        CollectionAssert.AreEqual(New String() {"b.wav", "c.wav"}, form.musicList.Items)
        Assert.AreEqual(store & "b.wav", form.wmp.URL)
        Assert.AreEqual("Playing: b.wav", form.StatusTextBox.Text)

        StringAssert.Contains("<a href=""CMD_REMMESSAGE_n.wav"">n.wav</a>", Page("GO_REMMESSAGE"))
        Page("CMD_REMMESSAGE_n.wav")
        CollectionAssert.AreEqual(New String() {"m.wav"}, form.messageList.Items)
        CallPrivate(form, "StopButton_Click", form.StopButton, EventArgs.Empty)
    End Sub

    <Test()> Public Sub OrderPagesMoveItemsUpAndDown()
        AddSongs(form.musicList, "a.wav", "b.wav", "c.wav")
        AddSongs(form.messageList, "m.wav", "n.wav")
        StringAssert.Contains("<br>b.wav <a href=""CMD_UPSONG_1"">Move Up</a> <a href=""CMD_DOWNSONG_1"">Move Down</a>", Page("GO_ORDERMUSIC"))
        ' The move command answers with the order page. Moving index 2 up turns a, b, c into a, c,
        ' b, so c now sits at index 1.
        StringAssert.Contains("<br>c.wav <a href=""CMD_UPSONG_1"">", Page("CMD_UPSONG_2"))
        CollectionAssert.AreEqual(New String() {"a.wav", "c.wav", "b.wav"}, form.musicList.Items)
        ' Moving index 0 down swaps it with index 1, so a, c, b becomes c, a, b.
        Page("CMD_DOWNSONG_0")
        CollectionAssert.AreEqual(New String() {"c.wav", "a.wav", "b.wav"}, form.musicList.Items)

        StringAssert.Contains("<br>n.wav <a href=""CMD_UPMESSAGE_1"">", Page("GO_ORDERMESSAGE"))
        ' Moving message 1 up puts n first. Moving index 0 down then restores m, n.
        StringAssert.Contains("<br>n.wav <a href=""CMD_UPMESSAGE_0"">", Page("CMD_UPMESSAGE_1"))
        Page("CMD_DOWNMESSAGE_0")
        CollectionAssert.AreEqual(New String() {"m.wav", "n.wav"}, form.messageList.Items)
    End Sub

    <Test()> Public Sub StartStopAndDiscoverActAsTheButtons()
        AddSongs(form.musicList, "a.wav")
        ' This recording left in the mailbox folder is what discover picks up.
        File.WriteAllBytes(Path.Combine(mailbox, "left.wav"), Device.Wav(1200))
        form.TabControl1.SelectedIndex = 0
        Page("CMD_STARTMUSIC")
        ' Start switches to tab 1 and plays the first song.
        Assert.AreEqual(1, form.TabControl1.SelectedIndex)
        Assert.AreEqual(store & "a.wav", form.wmp.URL)
        Assert.IsTrue(form.StopButton.Enabled)
        Page("CMD_STOPMUSIC")
        Assert.IsFalse(form.StopButton.Enabled)
        Assert.AreEqual("Ready.", form.StatusTextBox.Text)
        Page("CMD_DISCOVER")
        ' Discover moves the recording into the store under the name shown in the list, and leaves
        ' no wav file in the mailbox.
        Assert.AreEqual(1, form.messageList.Items.Count)
        Assert.IsTrue(File.Exists(store & CStr(form.messageList.Items(0))))
        Assert.IsEmpty(Directory.GetFiles(mailbox, "*.wav"))
    End Sub

    <Test()> Public Sub RecordPageNamesTheMailbox()
        StringAssert.Contains("mailbox <b>5001</b>", Page("GO_RECORD"))
        form.MailboxNumberTextBox.Text = ""
        ' With no mailbox number the page asks for the basic settings. The number is then put back
        ' for the shared window.
        StringAssert.Contains("Please enter the basic settings first.", Page("GO_RECORD"))
        form.MailboxNumberTextBox.Text = "5001"
    End Sub

    <Test()> Public Sub ScriptPageUsesTheScriptSettings()
        WindowsApplication1.My.MySettings.Default.marketingSettings = ""
        ' With empty script settings, the page asks for them first.
        StringAssert.Contains("Please set up your script settings first.", Page("GO_SCRIPTGEN"))
        WindowsApplication1.My.MySettings.Default.marketingSettings = String.Join(Chr(253), New String() {"old.example", "1 Main St", "Springfield", "Acme", "3", "40", "1990", "fast repairs", "Ann Lee", "subscription", "hardware", "free delivery"})
        ' The menu handler opens a modal dialog, which the timer answers with the website. The
        ' script below shows it in place of the stored first field.
        AnswerNextDialog("www.acme.example")
        CallPrivate(form, "EnterScriptSettingsToolStripMenuItem_Click", Nothing, EventArgs.Empty)
        Dim script As String = Page("GO_SCRIPTGEN")
        StringAssert.Contains("Thank you for calling Acme.", script)
        ' This sentence is built from the founding year, owner, staff count and location count
        ' fields.
        StringAssert.Contains("founded in 1990 by Ann Lee. Today 40 people in 3", script)
        StringAssert.Contains("As a hardware business working on a subscription model, Acme is known for fast repairs.", script)
        StringAssert.Contains("about free delivery.", script)
        StringAssert.Contains("at 1 Main St in Springfield, or on the web at www.acme.example.", script)
        ' Print goes to the WebBrowser, which has no engine under Mono and throws there.
        Dim printing As Exception = Assert.Catch(Sub() CallPrivate(form, "Button1_Click", form.Button1, EventArgs.Empty)).InnerException
        StringAssert.Contains("WebBrowser.Print", printing.StackTrace)
    End Sub

    <Test()> Public Sub UnknownRequestIsLogged()
        ' Uses a two second timeout. The server answers an unknown command with an empty body
        ' rather than an error status.
        Assert.IsEmpty(Fetch("CMD_DANCE", Nothing, 2))
        Assert.AreEqual("ERROR: There is something funny going on with a webclient at 127.0.0.1", form.sysTray.BalloonTipText)
        StringAssert.Contains("ERROR: There is something funny going on with a webclient at 127.0.0.1 at ", File.ReadAllText("nbxohmlog.txt"))
    End Sub
End Class
