Imports System.IO
Imports SollaRio

''' <summary>IMAPMailBox against the NBX stand-in's IMAP service.</summary>
<TestFixture()> Public Class IMAPMailBoxTests
    ''' <summary>
    ''' Because the field is WithEvents, assigning a new mailbox moves the Handles subscriptions
    ''' below to it, and assigning Nothing removes them.
    ''' </summary>
    Private WithEvents box As IMAPMailBox
    ''' <summary>
    ''' Record and Saw both take this list's lock, so an event recorded during a check inside Saw
    ''' cannot collide with that check.
    ''' </summary>
    Private events As New List(Of String)

    Private Sub Record(ByVal text As String)
        SyncLock events
            events.Add(text)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Each handler records its event as "kind id" (for example "new 2" or "error
    ''' IMAP_ERROR_BADCRDENTIALS"), which is the exact text that Saw and the list comparisons look
    ''' for.
    ''' </summary>
    Private Sub box_NewMessage(ByVal uniqueID As Integer) Handles box.NewMessage
        Record("new " & uniqueID)
    End Sub

    Private Sub box_MessageDeleted(ByVal uniqueID As Integer) Handles box.MessageDeleted
        Record("deleted " & uniqueID)
    End Sub

    Private Sub box_MessageRead(ByVal uniqueID As Integer) Handles box.MessageRead
        Record("read " & uniqueID)
    End Sub

    Private Sub box_ErrorEvent(ByVal theError As IMAPMailBox.IMAPERROR) Handles box.ErrorEvent
        Record("error " & theError.ToString)
    End Sub

    ''' <summary>
    ''' Waits through PumpUntil until the exact text has been recorded or the seconds have run out.
    ''' The result says whether it appeared in time.
    ''' </summary>
    Private Function Saw(ByVal text As String, Optional ByVal seconds As Double = 30) As Boolean
        Return PumpUntil(Function()
                             SyncLock events
                                 Return events.Contains(text)
                             End SyncLock
                         End Function, seconds)
    End Function

    ''' <summary>
    ''' Waits up to 60 seconds for the mailbox to report READY, which is long enough for a first
    ''' check that fetches every message.
    ''' </summary>
    Private Function Ready() As Boolean
        Return PumpUntil(Function() box.Status = IMAPMailBox.IMAPSTATUS.IMAP_STATUS_READY, 60)
    End Function

    ''' <summary>The \Seen flag that the stand-in holds for each UID, as "uid:0" or "uid:1".</summary>
    Private Function DeviceFlags(ByVal folder As String) As String
        Dim flags As New List(Of String)
        For Each line As String In File.ReadAllLines(Path.Combine(folder, "uids"))
            Dim fields() As String = line.Split(ControlChars.Tab)
            If fields(0) <> "next" Then flags.Add(fields(0) & ":" & fields(1))
        Next
        Return String.Join(" ", flags.ToArray)
    End Function

    ''' <summary>
    ''' NUnit keeps one fixture instance for all its tests, so events left over from the previous
    ''' test must be dropped.
    ''' </summary>
    <SetUp()> Public Sub Clear()
        events.Clear()
    End Sub

    ''' <summary>
    ''' Disposes the mailbox between two checks: Dispose waits only briefly for a running check.
    ''' </summary>
    <TearDown()> Public Sub DisposeBox()
        ' This returns at once after a test that has already disposed the box itself, because that
        ' test set the field to Nothing.
        If box Is Nothing Then Return
        Dim deadline As Date = Now.AddSeconds(60)
        ' The loop polls every millisecond and waits at most 60 seconds for a busy check to
        ' finish.
        Do While box.Status = IMAPMailBox.IMAPSTATUS.IMAP_STATUS_BUSY And Now < deadline
            Threading.Thread.Sleep(1)
        Loop
        box.Dispose()
        ' Clearing the field also unhooks the handlers, so a late event from this mailbox cannot
        ' reach the next test.
        box = Nothing
    End Sub

    <Test()> Public Sub ReadsTheInboxAndKeepsItBetweenRuns()
        Dim first() As Byte = Device.Wav(2500, 5)
        Dim folder As String = Device.NewMailbox("4001", "pw", first, Device.Wav(900, 6))
        box = New IMAPMailBox("4001", "pw", Device.Address)
        ' The test waits for the second message's event before Ready, so both arrivals are on
        ' record when the list is compared.
        Assert.IsTrue(Saw("new 2"))
        Assert.IsTrue(Ready())
        CollectionAssert.AreEqual(New Integer() {1, 2}, box.GetAllIDs)
        ' A first load reports only arrivals, in UID order, and no read or error events.
        CollectionAssert.AreEqual(New String() {"new 1", "new 2"}, events)
        Dim message As IMAPMailBox.message = box(1)
        Assert.AreEqual("Voice Message", message.Subject)
        Assert.AreEqual("""NBX Voice Mail"" <voicemail@nbx.local>", message.From)
        Assert.AreEqual("""Mailbox 4001"" <4001@nbx.local>", message.MsgTo)
        Assert.AreEqual("You have a voice message in mailbox 4001.", message.Body)
        Dim written As Date = File.GetLastWriteTimeUtc(Path.Combine(folder, "message1.wav")).AddHours(-5)
        Assert.AreEqual(written.AddTicks(-(written.Ticks Mod TimeSpan.TicksPerSecond)), message.TimeStamp)
        Assert.AreEqual("message1.wav", message.Attachments(0).name)
        CollectionAssert.AreEqual(first, message.Attachments(0).data)
        Assert.IsFalse(message.Read)
        ' Fetching the messages does not mark them seen on the device: both flags are still 0.
        Assert.AreEqual("1:0 2:0", DeviceFlags(folder))

        ' Disposing writes the cache as MBID4001.JMB in the working folder.
        DisposeBox()
        Assert.IsTrue(File.Exists("MBID4001.JMB"))
        events.Clear()
        box = New IMAPMailBox("4001", "pw", Device.Address)
        CollectionAssert.AreEqual(New Integer() {1, 2}, box.GetAllIDs)
        Assert.AreEqual("Voice Message", box(2).Subject)
        Assert.IsTrue(Ready())
        Assert.IsEmpty(events)
    End Sub

    <Test()> Public Sub PollingBringsNewAndDeletedMessages()
        Dim folder As String = Device.NewMailbox("4002", "pw", Device.Wav(800))
        ' Nothing in this test calls Update, so the arrival and deletion below rely on the box
        ' checking by itself when built with these extra arguments.
        box = New IMAPMailBox("4002", "pw", Device.Address, "143", True, "MBID", 2)
        Assert.IsTrue(Saw("new 1"))
        File.WriteAllBytes(Path.Combine(folder, "later.wav"), Device.Wav(700))
        Assert.IsTrue(Saw("new 2"))
        File.Delete(Path.Combine(folder, "message1.wav"))
        Assert.IsTrue(Saw("deleted 1"))
        CollectionAssert.AreEqual(New Integer() {2}, box.GetAllIDs)
    End Sub

    <Test()> Public Sub ReadStateFollowsBothWays()
        Dim folder As String = Device.NewMailbox("4003", "pw", Device.Wav(800), Device.Wav(600), Device.Wav(700))
        box = New IMAPMailBox("4003", "pw", Device.Address)
        Assert.IsTrue(Ready())
        Dim uids As String = Path.Combine(folder, "uids")
        For Each uid As Integer In New Integer() {2, 3}
            File.WriteAllText(uids, File.ReadAllText(uids).Replace(uid & vbTab & "0", uid & vbTab & "1"))
            Assert.AreEqual(IMAPMailBox.IMAPERROR.IMAP_ERROR_OK, box.Update())
            ' Update returns OK, and the read event is expected within one second after it.
            Assert.IsTrue(Saw("read " & uid, 1))
            Assert.IsTrue(box(uid).Read)
        Next

        ' The other direction: a read that is marked locally reaches the device through
        ' UpdateReadMessages followed by Update.
        box(1).Read = True
        box.UpdateReadMessages()
        Assert.AreEqual(IMAPMailBox.IMAPERROR.IMAP_ERROR_OK, box.Update())
        Assert.AreEqual("1:1 2:1 3:1", DeviceFlags(folder))
    End Sub

    <Test()> Public Sub DeleteMessageAtOnceOrAtTheNextCheck()
        Dim folder As String = Device.NewMailbox("4004", "pw", Device.Wav(800), Device.Wav(600))
        box = New IMAPMailBox("4004", "pw", Device.Address)
        Assert.IsTrue(Ready())
        ' Built without the extra arguments, the box deletes at once, so the file is gone right
        ' after the call.
        Assert.AreEqual(IMAPMailBox.IMAPERROR.IMAP_ERROR_OK, box.DeleteMessage(1))
        CollectionAssert.AreEqual(New Integer() {2}, box.GetAllIDs)
        Assert.IsFalse(File.Exists(Path.Combine(folder, "message1.wav")))
        DisposeBox()

        ' Built with the extra arguments, the delete is queued. The ID leaves the list at once,
        ' but the file stays until a later check removes it within 30 seconds.
        box = New IMAPMailBox("4004", "pw", Device.Address, "143", True, "MBID", 2)
        Assert.IsTrue(Ready())
        Assert.AreEqual(IMAPMailBox.IMAPERROR.IMAP_ERROR_OK, box.DeleteMessage(2))
        ' Deleting the same ID a second time still returns OK.
        Assert.AreEqual(IMAPMailBox.IMAPERROR.IMAP_ERROR_OK, box.DeleteMessage(2))
        Assert.IsEmpty(box.GetAllIDs)
        Assert.IsTrue(File.Exists(Path.Combine(folder, "message2.wav")))
        Assert.IsTrue(PumpUntil(Function() Not File.Exists(Path.Combine(folder, "message2.wav")), 30))
    End Sub

    <Test()> Public Sub ErrorsAreReported()
        Device.NewMailbox("4005", "pw", Device.Wav(800))
        box = New IMAPMailBox("4005", "wrong", Device.Address)
        ' Update right after construction returns INPROGRESS, since the first check is still
        ' running.
        Assert.AreEqual(IMAPMailBox.IMAPERROR.IMAP_ERROR_INPROGRESS, box.Update())
        Assert.IsTrue(Saw("error IMAP_ERROR_BADCRDENTIALS", 60))
        ' The mailbox disposes itself and, as any Dispose does, writes its cache.
        Assert.IsTrue(PumpUntil(Function() File.Exists("MBID4005.JMB"), 10))

        ' This box is not assigned to the field, so TearDown does not dispose it and its events
        ' are not recorded. Only LastError is polled.
        Dim dead As New IMAPMailBox("4005", "pw", Device.DeadAddress)
        Assert.IsTrue(PumpUntil(Function() dead.LastError = IMAPMailBox.IMAPERROR.IMAP_ERROR_CANTCONNECT, 10))
    End Sub

    <Test()> Public Sub ReadOnlyMailboxKeepsDeletesQueued()
        Dim folder As String = Device.NewMailbox("4006", "pw", Device.Wav(800), Device.Wav(600))
        File.WriteAllText(Path.Combine(folder, "readonly"), "")
        box = New IMAPMailBox("4006", "pw", Device.Address)
        Assert.IsTrue(Saw("error IMAP_ERROR_MAILBOXREADONLY"))
        Assert.IsTrue(Ready())
        events.Clear()
        ' DeleteMessage still returns OK. The refusal arrives as an error event, the ID leaves the
        ' local list, and the file stays on the device.
        Assert.AreEqual(IMAPMailBox.IMAPERROR.IMAP_ERROR_OK, box.DeleteMessage(1))
        Assert.IsTrue(Saw("error IMAP_ERROR_MAILBOXREADONLY", 1))
        CollectionAssert.AreEqual(New Integer() {2}, box.GetAllIDs)
        Assert.IsTrue(File.Exists(Path.Combine(folder, "message1.wav")))

        File.Delete(Path.Combine(folder, "readonly"))
        ' With the marker gone, the next Update carries out the queued delete, and the local list
        ' stays as it was.
        Assert.AreEqual(IMAPMailBox.IMAPERROR.IMAP_ERROR_OK, box.Update())
        Assert.IsFalse(File.Exists(Path.Combine(folder, "message1.wav")))
        CollectionAssert.AreEqual(New Integer() {2}, box.GetAllIDs)
    End Sub

    <Test()> Public Sub DisposeAfterAReadOnlyDeleteWritesTheCache()
        Dim folder As String = Device.NewMailbox("4007", "pw", Device.Wav(800))
        File.WriteAllText(Path.Combine(folder, "readonly"), "")
        box = New IMAPMailBox("4007", "pw", Device.Address)
        Assert.IsTrue(Ready())
        Assert.AreEqual(IMAPMailBox.IMAPERROR.IMAP_ERROR_OK, box.DeleteMessage(1))
        ' Dispose runs on its own thread so that Join can bound it to ten seconds. The field is
        ' cleared first so that TearDown does not dispose the box again.
        Dim disposing As New Threading.Thread(AddressOf box.Dispose)
        box = Nothing
        disposing.IsBackground = True
        disposing.Start()
        Assert.IsTrue(disposing.Join(10000))
        Assert.IsTrue(File.Exists("MBID4007.JMB"))
    End Sub

    <Test()> Public Sub ReadsTheDateOfAnNBXEastOfGMT()
        Dim folder As String = Device.NewMailbox("4008", "pw", Device.Wav(800))
        ' ZoneOffset reads the sign at index 3, the hours at 4–5 and the minutes at 6–7.
        ' "GMT+0100" therefore gives +60 minutes, and the expected time is the write time plus one
        ' hour.
        File.WriteAllText(Path.Combine(Device.DataFolder, "nbx.ini"), "timezone=GMT+0100")
        Try
            box = New IMAPMailBox("4008", "pw", Device.Address)
            Assert.IsTrue(Saw("new 1"))
            Dim written As Date = File.GetLastWriteTimeUtc(Path.Combine(folder, "message1.wav")).AddHours(1)
            Assert.AreEqual(written.AddTicks(-(written.Ticks Mod TimeSpan.TicksPerSecond)), box(1).TimeStamp)
        Finally
            ' The file is removed even on failure, so later tests get the default GMT-0500.
            File.Delete(Path.Combine(Device.DataFolder, "nbx.ini"))
        End Try
    End Sub
End Class
