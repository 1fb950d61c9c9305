Imports System.IO
Imports WindowsApplication1

<TestFixture()> Public Class ControlsTabTests

    ''' <summary>
    ''' Builds a Selecting event for tab index 1 and passes it to the form's handler. The handler
    ''' refuses the tab by setting Cancel, so a true result means the tab opened.
    ''' </summary>
    Private Function EnterControlsTab(ByVal form As Form1) As Boolean
        Dim e As New TabControlCancelEventArgs(form.ControlTab, 1, False, TabControlAction.Selecting)
        CallPrivate(form, "TabControl1_Selecting", form.TabControl1, e)
        Return Not e.Cancel
    End Function

    <Test()> Public Sub EnteringTheControlsTabDownloadsTheMessages()
        Dim store As String = Device.NewStore()
        ' The two seeds make the two files differ, so a download that mixed them up would be
        ' caught.
        Device.NewMailbox("3001", "4321", Device.Wav(3000, 3), Device.Wav(4000, 4))
        Using form As Form1 = OpenForm1(store, "3001", "4321")
            Dim lines As New List(Of String)
            Dim progress As New List(Of Integer)
            ' Every change of the status text is kept, because later lines overwrite the earlier
            ' ones that the subset check below needs.
            AddHandler form.StatusTextBox.TextChanged, Sub() lines.Add(form.StatusTextBox.Text)
            ' The progress bar is sampled at each Status event of the form's NBX object while the
            ' download runs, not after it has finished.
            AddHandler CType(GetPrivate(form, "theNBX"), SollaRio.NBX).Status, Sub() progress.Add(form.downloadProgress.Value)

            Assert.IsTrue(EnterControlsTab(form))

            Assert.AreEqual(2, form.messageList.Items.Count)
            For Each item As String In form.messageList.Items
                ' The store ends in a backslash, so joining it to a list item gives the downloaded
                ' file's path.
                Assert.IsTrue(File.Exists(store & item), item)
            Next
            ' A subset check ignores order and extra lines, so other status text in between does
            ' not fail the test.
            CollectionAssert.IsSubsetOf(New String() {"Connecting to NBX...", "Downloading message 1 of 2...", "Downloading message 2 of 2...", "Ready."}, lines)
            Assert.That(progress.Max, NUnit.Framework.Is.GreaterThan(0))
            Assert.AreEqual("Ready.", form.StatusTextBox.Text)
            Assert.IsTrue(form.UpMessageButton.Enabled)
        End Using
    End Sub

    <Test()> Public Sub ControlsTabRefusesWrongPasswordAndDeadAddress()
        Device.NewMailbox("3002", "4321", Device.Wav(1000))
        Using form As Form1 = OpenForm1(Device.NewStore(), "3002", "0000")
            Assert.IsFalse(EnterControlsTab(form))
            StringAssert.StartsWith("ERROR: Cannot authenticate with given credentials.", form.sysTray.BalloonTipText)
            ' The password is corrected before the address is spoiled, so the second refusal can
            ' only come from the address.
            form.MailboxPasswordTextBox.Text = "4321"
            form.NBXAddressTextBox.Text = Device.DeadAddress
            Assert.IsFalse(EnterControlsTab(form))
            StringAssert.StartsWith("ERROR: Cannot connect to NBX.", form.sysTray.BalloonTipText)
            ' The tab is still refused once the save folder is also emptied, and nothing is
            ' listed.
            form.SaveToTextBox.Text = ""
            Assert.IsFalse(EnterControlsTab(form))
            Assert.AreEqual(0, form.messageList.Items.Count)
        End Using
    End Sub

    <Test()> Public Sub DiscoverButtonAndAutoDiscoverFetchNewMessages()
        Dim box As String = Device.NewMailbox("3003", "4321", Device.Wav(1000))
        Using form As Form1 = OpenForm1(Device.NewStore(), "3003", "4321")
            CallPrivate(form, "DiscoverMessages_Click", form.DiscoverMessages, EventArgs.Empty)
            Assert.AreEqual(1, form.messageList.Items.Count)

            ' Any .wav file in the mailbox folder counts as a voice message, so this file becomes
            ' the second one.
            File.WriteAllBytes(Path.Combine(box, "later.wav"), Device.Wav(1500))
            form.AutoDiscoverCheckBox.Checked = True
            Assert.IsTrue(form.DiscoverTimer.Enabled)
            ' The tick is called directly, so the test does not wait for the timer's interval.
            CallPrivate(form, "DiscoverTimer_Tick", form.DiscoverTimer, EventArgs.Empty)
            Assert.AreEqual(2, form.messageList.Items.Count)
            Assert.IsTrue(form.DiscoverTimer.Enabled)
            Assert.AreEqual("Ready.", form.StatusTextBox.Text)
        End Using
    End Sub
End Class
