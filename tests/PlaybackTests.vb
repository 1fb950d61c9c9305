Imports System.IO
Imports WindowsApplication1

''' <summary>
''' Music and messages through Form1's own handlers, with the media player and winmm stand-ins.
''' </summary>
<TestFixture()> Public Class PlaybackTests
    ''' <summary>
    ''' Storage folder path from Device.NewStore. File names are joined to it with no separator
    ''' added, and the store prefix is cut from player URLs to give plain names.
    ''' </summary>
    Private store As String
    Private form As Form1
    ''' <summary>
    ''' Names of the songs the player started, in order, filled by the handler that Open adds.
    ''' </summary>
    Private played As List(Of String)

    ''' <summary>
    ''' Each test gets a fresh store and a window from OpenForm1, which clears the saved playlist,
    ''' message list and shuffle settings before the form loads.
    ''' </summary>
    <SetUp()> Public Sub Open()
        store = Device.NewStore()
        form = OpenForm1(store)
        played = New List(Of String)
        ' Adds the stored name each time the player reports state 3. The store prefix is cut from
        ' the URL, so entries compare directly with the names Stored returns.
        AddHandler form.wmp.PlayStateChange, Sub(sender, e) If e.newState = 3 Then played.Add(form.wmp.URL.Substring(store.Length))
    End Sub

    <TearDown()> Public Sub Close()
        ' Disposing the window also ends its player, so the next test's window starts alone.
        form.Dispose()
    End Sub

    Private Sub Click(ByVal handler As String)
        ' Passes Nothing as the sender. The scroll and tick handlers are called through
        ' CallPrivate with their control as sender instead.
        CallPrivate(form, handler, Nothing, EventArgs.Empty)
    End Sub

    ''' <summary>Songs or messages of these lengths in seconds, in the storage folder.</summary>
    Private Function Stored(ByVal list As ListBox, ByVal prefix As String, ByVal ParamArray seconds() As Double) As String()
        Dim names As New List(Of String)
        For i As Integer = 0 To seconds.Length - 1
            names.Add(prefix & i & ".wav")
            ' Files are named prefix plus index, such as song0.wav and song1.wav. Each length is
            ' multiplied by 8000 first, so 0.2 s gives 1600 and 0.1 s gives 800, which the winmm
            ' log reports as 0.100 s.
            File.WriteAllBytes(store & names(i), Device.Wav(CInt(seconds(i) * 8000)))
            list.Items.Add(names(i))
        Next
        Return names.ToArray
    End Function

    Private Function WinmmLines() As String()
        ' Returns an empty array when nothing has been logged yet, so Length and Skip still work.
        Return If(File.Exists(Device.WinmmLog), File.ReadAllLines(Device.WinmmLog), New String() {})
    End Function

    <Test()> Public Sub MusicListAddCopiesInAndOrders()
        ' The files start outside the store, so the test can see the add handler copy them in.
        Dim outside As String = Path.Combine(Device.WorkFolder, "outside")
        Directory.CreateDirectory(outside)
        For Each name As String In New String() {"song-a.wav", "song-b.wav"}
            File.WriteAllBytes(Path.Combine(outside, name), Device.Wav(800))
            ' The timer is armed before the click because the handler's file dialog is modal. The
            ' click returns only after the timer has typed the path and pressed Open.
            AnswerNextDialog(Path.Combine(outside, name))
            Click("AddMusicButton_Click")
        Next
        CollectionAssert.AreEqual(New String() {"song-a.wav", "song-b.wav"}, form.musicList.Items)
        Assert.IsTrue(File.Exists(store & "song-b.wav"))
        ' Adding the first song enables the play and order buttons.
        Assert.IsTrue(form.PlayButton.Enabled And form.UpMusicButton.Enabled)

        ' Moving the last item up and then down restores the original order. Remove then takes out
        ' song-b, the moved item.
        form.musicList.SelectedIndex = 1
        Click("UpMusicButton_Click")
        CollectionAssert.AreEqual(New String() {"song-b.wav", "song-a.wav"}, form.musicList.Items)
        Click("DownMusicButton_Click")
        CollectionAssert.AreEqual(New String() {"song-a.wav", "song-b.wav"}, form.musicList.Items)
        Click("RemoveMusicButton_Click")
        CollectionAssert.AreEqual(New String() {"song-a.wav"}, form.musicList.Items)
        ' With a single item left there is nothing to move, so the up button is disabled.
        Assert.IsFalse(form.UpMusicButton.Enabled)
    End Sub

    <Test()> Public Sub PlayGoesThroughTheSongsInOrderOrAtRandomUntilStop()
        ' Three short songs keep the loop fast. Play starts at the selected index 1 and runs 1, 2,
        ' then wraps to 0 and 1 again.
        Dim songs() As String = Stored(form.musicList, "song", 0.2, 0.2, 0.2)
        form.musicVolumeTrack.Value = 70
        form.musicList.SelectedIndex = 1
        Click("PlayButton_Click")
        ' The trackbar value is applied to the player when play starts.
        Assert.AreEqual(70, form.wmp.settings.volume)
        Assert.IsTrue(PumpUntil(Function() played.Count >= 4, 10))
        CollectionAssert.AreEqual(New String() {songs(1), songs(2), songs(0), songs(1)}, played.GetRange(0, 4))
        form.musicVolumeTrack.Value = 30
        ' Setting Value from code raises no Scroll event, so the handler is called directly.
        CallPrivate(form, "musicVolumeTrack_Scroll", form.musicVolumeTrack, EventArgs.Empty)
        Assert.AreEqual(30, form.wmp.settings.volume)

        Click("StopButton_Click")
        Dim count As Integer = played.Count
        ' Pumps a full second with a condition that never holds, so any song that still started
        ' after Stop would change the count.
        PumpUntil(Function() False, 1)
        Assert.AreEqual(count, played.Count)
        Assert.AreEqual("Ready.", form.StatusTextBox.Text)

        played.Clear()
        form.musicIsShuffle.Checked = True
        Click("PlayButton_Click")
        ' Eight starts in shuffle give seven neighbouring pairs. No pair may repeat a song, and
        ' every name must be one of the three stored songs.
        Assert.IsTrue(PumpUntil(Function() played.Count >= 8, 10))
        Click("StopButton_Click")
        For i As Integer = 1 To 7
            Assert.AreNotEqual(played(i - 1), played(i))
        Next
        CollectionAssert.IsSubsetOf(played.Distinct(), songs)
    End Sub

    <Test()> Public Sub MissingSongIsReportedRemovedAndTheNextPlays()
        ' The missing entry comes first and is selected, so the very first play attempt meets it.
        form.musicList.Items.Add("missing.wav")
        Dim songs() As String = Stored(form.musicList, "song", 5)
        form.musicList.SelectedIndex = 0
        Click("PlayButton_Click")
        Assert.IsTrue(PumpUntil(Function() played.Contains(songs(0)), 5))
        ' The missing entry has been removed from the list, and the stored song plays in its
        ' place.
        CollectionAssert.AreEqual(songs, form.musicList.Items)
        Dim message As String = "missing.wav could not be found or is invalid, and was automatically removed from the playlist."
        Assert.AreEqual("ERROR: " & message, form.sysTray.BalloonTipText)
        ' The same error text goes to the tray balloon and to nbxohmlog.txt in the working folder.
        ' In the log it is followed by " at " and more text.
        StringAssert.Contains("ERROR: " & message & " at ", File.ReadAllText("nbxohmlog.txt"))
        Click("StopButton_Click")
    End Sub

    <Test()> Public Sub MessageListAddOrderRenameAndPreview()
        Dim outside As String = Path.Combine(Device.WorkFolder, "outside-messages")
        Directory.CreateDirectory(outside)
        File.WriteAllBytes(Path.Combine(outside, "hello.wav"), Device.Wav(2400))
        AnswerNextDialog(Path.Combine(outside, "hello.wav"))
        Click("AddMessageButton_Click")
        Stored(form.messageList, "message", 0.1)
        CollectionAssert.AreEqual(New String() {"hello.wav", "message0.wav"}, form.messageList.Items)

        form.messageList.SelectedIndex = 1
        Click("UpMessageButton_Click")
        Click("DownMessageButton_Click")
        Click("UpMessageButton_Click")
        CollectionAssert.AreEqual(New String() {"message0.wav", "hello.wav"}, form.messageList.Items)

        form.messageList.SelectedIndex = 1
        AnswerNextDialog("welcome")
        Click("RenameCMSItem_Click")
        CollectionAssert.AreEqual(New String() {"message0.wav", "welcome.wav"}, form.messageList.Items)
        Assert.IsTrue(File.Exists(store & "welcome.wav"))
        Assert.IsFalse(File.Exists(store & "hello.wav"))

        Dim started As Date = Now
        Click("PreviewButton_Click")
        Assert.That((Now - started).TotalSeconds, NUnit.Framework.Is.GreaterThanOrEqualTo(0.29))
        Assert.AreEqual("PlaySound " & store & "welcome.wav: 0.300 s", WinmmLines.Last)

        form.messageList.SelectedIndex = 0
        Click("RemoveMessageButton_Click")
        CollectionAssert.AreEqual(New String() {"welcome.wav"}, form.messageList.Items)
    End Sub

    <Test()> Public Sub MessagesPlayWhileTheMusicPlays()
        ' A single 30 s song keeps the music playing while the ticks run.
        Stored(form.musicList, "song", 30)
        Dim messages() As String = Stored(form.messageList, "message", 0.1, 0.1, 0.1)
        form.TrackBar1.Value = 10
        ' TrackBar1 at 10, through its scroll handler, sets the message interval checked below as
        ' 10000 ms, that is 10 times 1000.
        CallPrivate(form, "TrackBar1_Scroll", form.TrackBar1, EventArgs.Empty)
        form.messageVolTrack.Value = 40
        CallPrivate(form, "messageVolTrack_Scroll", form.messageVolTrack, EventArgs.Empty)
        ' A message volume of 40 out of 100 gives 0.4 × 0xFFFF = 0x6666 per channel. The logged
        ' word holds that value in both halves.
        Assert.AreEqual("waveOutSetVolume 0: 0x66666666", WinmmLines.Last)
        Dim shown As New List(Of Boolean)
        ' Records each visibility change, so every message played should add True and then False.
        AddHandler form.MessagePlayingLabel.VisibleChanged, Sub() shown.Add(form.MessagePlayingLabel.Visible)

        form.musicList.SelectedIndex = 0
        Click("PlayButton_Click")
        Assert.IsTrue(form.messageTimer.Enabled)
        Assert.AreEqual(10000, form.messageTimer.Interval)
        Dim before As Integer = WinmmLines.Length
        For i As Integer = 1 To 3
            ' The ticks are called directly instead of waiting 10 s each. In linear order, three
            ' ticks play the three messages in list order.
            CallPrivate(form, "messageTimer_Tick", form.messageTimer, EventArgs.Empty)
        Next
        Dim lines() As String = WinmmLines.Skip(before).Where(Function(line) line.StartsWith("PlaySound")).ToArray
        CollectionAssert.AreEqual(New String() {"PlaySound " & store & messages(0) & ": 0.100 s", "PlaySound " & store & messages(1) & ": 0.100 s", "PlaySound " & store & messages(2) & ": 0.100 s"}, lines)
        CollectionAssert.AreEqual(New Boolean() {True, False, True, False, True, False}, shown)
        ' After the messages, the music volume is back at its trackbar value.
        Assert.AreEqual(form.musicVolumeTrack.Value, form.wmp.settings.volume)
        Assert.IsTrue(form.messageTimer.Enabled)

        form.MessagesIsShuffle.Checked = True
        before = WinmmLines.Length
        For i As Integer = 1 To 6
            CallPrivate(form, "messageTimer_Tick", form.messageTimer, EventArgs.Empty)
        Next
        ' Every new log line is compared here, not only the PlaySound lines. No two neighbouring
        ' lines may be equal.
        lines = WinmmLines.Skip(before).ToArray
        For i As Integer = 1 To 5
            Assert.AreNotEqual(lines(i - 1), lines(i))
        Next

        form.MessagesIsLinear.Checked = True
        form.messageList.Items.Add("missing.wav")
        ' The private position is set so that this tick meets the appended missing entry. The
        ' entry is removed, leaving the three stored messages, and the error is shown in the
        ' balloon.
        SetPrivate(form, "messageIndex", 2)
        CallPrivate(form, "messageTimer_Tick", form.messageTimer, EventArgs.Empty)
        CollectionAssert.AreEqual(messages, form.messageList.Items)
        Assert.AreEqual("ERROR: missing.wav could not be found, and was removed from the message list.", form.sysTray.BalloonTipText)
        Click("StopButton_Click")
        ' Stop also stops the message timer.
        Assert.IsFalse(form.messageTimer.Enabled)
    End Sub

    <Test()> Public Sub ExitSavesTheListsAndCloseHidesToTheTray()
        form.musicList.Items.AddRange(New String() {"a.wav", "b.wav"})
        form.messageList.Items.Add("m.wav")
        ' Close hides the window to the tray instead of ending it, so the restore menu can show it
        ' again.
        form.Close()
        Assert.IsFalse(form.Visible)
        Assert.IsNotNull(form.sysTray.Icon)
        Click("RestoreToolStripMenuItem_Click")
        Assert.IsTrue(form.Visible)

        Click("ExitToolStripMenuItem1_Click")
        ' Exit saves each list as its names, each one followed by a semicolon.
        Assert.AreEqual("a.wav;b.wav;", WindowsApplication1.My.MySettings.Default.Playlist)
        Assert.AreEqual("m.wav;", WindowsApplication1.My.MySettings.Default.msgList)
    End Sub
End Class
