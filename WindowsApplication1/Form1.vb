Imports SollaRio
Imports System.Threading
Imports System.IO
Imports System.Net
Imports System.Text

Public Class Form1
#Region "Declarations"
    ''' <summary>
    ''' Declares the winmm wave-out volume call: the 32-bit value carries one 16-bit level per
    ''' channel, low word first and high word second, each from 0 to 65535. SetVolume builds that
    ''' packed value and always targets device 0.
    ''' </summary>
    Declare Function waveOutSetVolume Lib "winmm.dll" (ByVal wDeviceID As Integer, ByVal dwVolume As UInt32) As Int32
    ''' <summary>
    ''' PlaySound returns zero when the sound could not be played and nonzero otherwise;
    ''' messageTimer_Tick turns a zero result into an exception so that the missing message is
    ''' dropped from its list.
    ''' </summary>
    Declare Auto Function PlaySound Lib "winmm.dll" (ByVal name As String, ByVal hmod As Integer, ByVal flags As Integer) As Integer
    Public Const SND_SYNC As Integer = &H0 'synchronous playback
    Public Const SND_FILENAME As Integer = &H20000 'name is a file name
    Public Const SND_NODEFAULT As Integer = &H2 'no default sound when the file can't be played
    ''' <summary>
    ''' Set to True when the form closes for any reason other than the user closing the window.
    ''' </summary>
    Dim quit As Boolean = False
    ''' <summary>
    ''' Index into musicList of the track last handed to the player. PlayNext moves it forward or
    ''' picks it at random, and DoPlay and the list's selection change both reset it.
    ''' </summary>
    Dim musicIndex As Integer = 0
    ''' <summary>
    ''' Index into messageList of the last message played. It starts at -1 so that linear order
    ''' begins with item 0, because messageTimer_Tick adds one before it plays anything.
    ''' </summary>
    Dim messageIndex As Integer = -1
    ''' <summary>
    ''' Declared WithEvents so that theNBX_Status receives the download progress and error events
    ''' raised while GetMessages runs.
    ''' </summary>
    WithEvents theNBX As SollaRio.NBX
    Dim newSong As Boolean = True
    ''' <summary>
    ''' True while the media player reports no playback, False once it reports playing;
    ''' wmp_PlayStateChange keeps it current. The tab switch guard, the web REMSONG command and the
    ''' script settings menu all read it.
    ''' </summary>
    Dim playStop As Boolean = True
    ''' <summary>
    ''' True after DoStop and False after DoPlay. Timer2_Tick only advances to the next track while
    ''' it is False, so a Stop press stops the playlist from chaining on.
    ''' </summary>
    Dim stopPress As Boolean = True
    ''' <summary>
    ''' True only while messageTimer_Tick is inside its synchronous PlaySound call. Switching to tab
    ''' 0 is refused while it is set.
    ''' </summary>
    Dim playingMessage As Boolean = False
    Dim workerThread As Thread
    ''' <summary>
    ''' When True, the next switch to tab 0 skips the "music is playing" prompt; every switch to tab
    ''' 0 and every switch to tab 1 that reconnects clears it again.
    ''' </summary>
    Dim skipStopWarning As Boolean = False
    ''' <summary>
    ''' Chooses which list a web upload joins: GO_ADDSONG sets it True and GO_ADDMESSAGE sets it
    ''' False, so each POST follows whichever add page was served last.
    ''' </summary>
    Dim AddSongOrMessage As Boolean = True
    ''' <summary>
    ''' Ten page templates indexed by PageCodes values, loaded once by webController and read by
    ''' DoWebRequest.
    ''' </summary>
    Dim webPages(9) As String 'stuff html files into memory, this will be the array representing the files
    ''' <summary>
    ''' Raw bytes of the logo image, served as-is for GET requests for "nbxohmlogo.jpg".
    ''' </summary>
    Dim nbxOhmLogo() As Byte
    ''' <summary>
    ''' Set when the user enters tab 2, so that the next move to tab 1 skips reconnecting to the NBX
    ''' and refetching messages.
    ''' </summary>
    Dim cameFromScriptTab As Boolean = False
    Dim theLicensing As New SollaRio.Licensing
    Public helpFile As String
    ''' <summary>
    ''' Cleared when HttpListener is unsupported or the web server fails to start or dies; while it
    ''' is False, tab 2 cannot be selected.
    ''' </summary>
    Dim canGoScriptTab As Boolean = True
    Const APPID As Integer = 10002

    Private Sub SetVolume(ByVal newVol As Double)
        ' Scales a 0 to 100 percent value to 0 to 65535 and shifts it into the high word. For
        ' example, 50 gives 65535/100*50 = 32767.5, CULng rounds half to even to 32768, and the
        ' shift yields &H80000000.
        Dim newVolCalc As UInt32 = CULng(65535 / 100 * newVol) << 16
        ' Adds the same level into the low word so that both channels match: at 50 percent the
        ' packed value is &H80008000, and at 100 percent it is &HFFFFFFFF.
        newVolCalc += CULng(65535 / 100 * newVol)
        waveOutSetVolume(0, newVolCalc)
    End Sub

    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Closing the window by hand only hides the form, so the program keeps running behind its
        ' tray icon. Application.Exit comes through with a different close reason and takes the
        ' Else branch.
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            Me.Hide()
        Else
            Dim item As String
            Dim itemList As String = String.Empty
            ' Both playlists are saved as file names each followed by ";", for example
            ' "a.mp3;b.wav;". Form1_Load splits on ";" and drops the empty last piece.
            quit = True
            For Each item In musicList.Items
                itemList &= item & ";"
            Next
            My.Settings.Playlist = itemList
            itemList = String.Empty
            For Each item In messageList.Items
                itemList &= item & ";"
            Next
            My.Settings.msgList = itemList
            My.Settings.Save()
        End If
    End Sub
#End Region

#Region "Form load, shutdown, and default handlers"
    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' All setup below runs only when the registration key built from the stored license string
        ' reports itself valid for APPID. Otherwise the tabs and the script settings menu stay
        ' disabled and the status box explains why.
        Dim registrationKey As New Licensing.RegistrationKey(My.Settings.license)
        If registrationKey.IsValid(APPID) Then
            If HttpListener.IsSupported = False Then
                MsgBox("Windows XP SP2 or Server 2003 is required for the web interface. Web interface is disabled.", MsgBoxStyle.Exclamation, "WARNING")
            End If
            Dim itemString As String = My.Settings.Playlist
            Dim item As String
            Dim items As String()
            ' An empty saved playlist splits into a single empty string, and the "" test skips it,
            ' so the list stays empty.
            items = itemString.Split(";")
            For Each item In items
                If item <> "" Then musicList.Items.Add(item)
            Next
            itemString = My.Settings.msgList
            items = itemString.Split(";")
            For Each item In items
                If item <> "" Then messageList.Items.Add(item)
            Next
            ' The NBX object is created here with the address currently in the text box. Entering
            ' tab 1 copies the text box into theNBX.Address again before each connection.
            theNBX = New NBX(Me.NBXAddressTextBox.Text, "", "")
            If musicList.Items.Count > 0 Then PlayButton.Enabled = True
            If musicList.Items.Count > 1 Then UpMusicButton.Enabled = True : DownMusicButton.Enabled = True
            If messageList.Items.Count > 1 Then UpMessageButton.Enabled = True : DownMessageButton.Enabled = True
            intervalLabel.Text = Trim(Str(Me.TrackBar1.Value))
            ' The storage folder must end in a backslash, because every file path in this class is
            ' built by plain concatenation, as in SaveToTextBox.Text & fileName.
            If My.Settings.messageStore.Length > 0 AndAlso My.Settings.messageStore(My.Settings.messageStore.Length - 1) <> "\" Then
                My.Settings.messageStore &= "\"
                Me.SaveToTextBox.Text &= "\"
            End If
            ' A path without ":" has no drive letter. The problem is only reported, and loading
            ' carries on.
            If Me.SaveToTextBox.Text.Contains(":") = False Then
                DoError("Not a valid file storage location.")
            End If
            ' When the storage folder is missing, both lists are cleared first: they hold bare
            ' file names that point into that folder. The folder is then created; a failure to
            ' create it is only reported.
            If My.Computer.FileSystem.DirectoryExists(Me.SaveToTextBox.Text) = False Then
                Try
                    Me.musicList.Items.Clear()
                    Me.messageList.Items.Clear()
                    My.Computer.FileSystem.CreateDirectory(Me.SaveToTextBox.Text)
                    MsgBox("Created new folder """ & Me.SaveToTextBox.Text & """", MsgBoxStyle.Information, "Information")
                Catch
                    DoError("Not a valid file storage location, or insufficent rights to create folder.")
                End Try
            End If

            ' The interval setting is in seconds and the timer counts in milliseconds, so 30
            ' becomes 30000. The timer is stopped here and only started by DoPlay or when messages
            ' are added.
            messageTimer.Interval = My.Settings.messageInterval * 1000
            messageTimer.Stop()
            ' Applies the message volume to the wave-out device at startup, before any message is
            ' played.
            SetVolume(messageVolTrack.Value)
            If HttpListener.IsSupported Then
                ' The web server loops forever on its own thread. IsBackground lets the process
                ' exit without waiting for that thread.
                workerThread = New Thread(AddressOf webController)
                workerThread.IsBackground = True
                workerThread.Start()
            Else
                ' Without HttpListener no web pages can be served, so tab 2 is blocked from here
                ' on.
                Me.canGoScriptTab = False
            End If
            If My.Settings.musicShuffle = False Then
                Me.musicIsLinear.Checked = True
            End If
            If My.Settings.messageShuffle = False Then
                Me.MessagesIsLinear.Checked = True
            End If
        Else
            If My.Settings.license = "" Then
                Me.StatusTextBox.Text = "Unregistered. Please contact your dealer for a trial."
            Else
                Me.StatusTextBox.Text = "Your Trial is over. To purchase, call your dealer."
            End If
            Me.TabControl1.Enabled = False
            Me.EnterScriptSettingsToolStripMenuItem.Enabled = False
        End If
        ' The help page is expected next to the executable, whatever the current working directory
        ' is.
        Me.helpFile = Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly.Location) & "\help.html"
    End Sub
#End Region

#Region "Add/Remove/Order messages"
    Private Sub AddMessageButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddMessageButton.Click
        ' Picks an audio file, copies it into the storage folder when it comes from elsewhere, and
        ' adds only its bare file name to messageList.
        Dim fileOpen As New OpenFileDialog()
        Dim theDirectory As String
        Dim theFile As String

        fileOpen.InitialDirectory = Me.SaveToTextBox.Text
        fileOpen.Filter = "Audio (*.wav;*.wma;*.mp3)|*.wav;*.wma;*.mp3"
        fileOpen.FilterIndex = 2
        fileOpen.RestoreDirectory = True

        If fileOpen.ShowDialog() = Windows.Forms.DialogResult.OK Then
            PlayButton.Enabled = True
            ' Splits the chosen path at its last "\" or "/": "C:\Audio\promo.wav" gives the folder
            ' "C:\Audio" and the name "promo.wav".
            theDirectory = fileOpen.FileName.Substring(0, fileOpen.FileName.LastIndexOfAny(New Char() {"\"c, "/"c}))
            theFile = fileOpen.FileName.Substring(fileOpen.FileName.LastIndexOfAny(New Char() {"\"c, "/"c}) + 1, fileOpen.FileName.Length - fileOpen.FileName.LastIndexOfAny(New Char() {"\"c, "/"c}) - 1)
            If theDirectory <> Me.SaveToTextBox.Text Then
                ' An existing file of the same name in the storage folder is not overwritten; the
                ' list entry then refers to that existing file.
                If Not My.Computer.FileSystem.FileExists(Me.SaveToTextBox.Text & theFile) Then
                    Try
                        My.Computer.FileSystem.CopyFile(fileOpen.FileName, Me.SaveToTextBox.Text & theFile)
                    Catch
                        ' If the copy fails, the method returns before the name is added, so the
                        ' list never names a file that was not migrated.
                        DoError("Could not migrate file to the set storage directory. Verify sufficent disk space exists and you have correct permissions.")
                        Exit Sub
                    End Try

                End If
            End If
            messageList.Items.Add(theFile)
        End If
        ' This check also runs when the dialog was cancelled. With two or more messages, it starts
        ' the message timer and enables reordering.
        If messageList.Items.Count > 1 Then
            messageTimer.Start()
            UpMessageButton.Enabled = True
            DownMessageButton.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Same flow as AddMessageButton_Click, but for musicList, and without touching the message
    ''' timer.
    ''' </summary>
    Private Sub AddMusicButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddMusicButton.Click
        Dim fileOpen As New OpenFileDialog()
        Dim theDirectory As String
        Dim theFile As String

        fileOpen.InitialDirectory = Me.SaveToTextBox.Text
        fileOpen.Filter = "Audio (*.wav;*.wma;*.mp3)|*.wav;*.wma;*.mp3"
        fileOpen.FilterIndex = 2
        fileOpen.RestoreDirectory = True

        If fileOpen.ShowDialog() = Windows.Forms.DialogResult.OK Then
            PlayButton.Enabled = True
            theDirectory = fileOpen.FileName.Substring(0, fileOpen.FileName.LastIndexOfAny(New Char() {"\"c, "/"c}))
            theFile = fileOpen.FileName.Substring(fileOpen.FileName.LastIndexOfAny(New Char() {"\"c, "/"c}) + 1, fileOpen.FileName.Length - fileOpen.FileName.LastIndexOfAny(New Char() {"\"c, "/"c}) - 1)
            If theDirectory <> Me.SaveToTextBox.Text Then
                If Not My.Computer.FileSystem.FileExists(Me.SaveToTextBox.Text & theFile) Then
                    Try
                        My.Computer.FileSystem.CopyFile(fileOpen.FileName, Me.SaveToTextBox.Text & theFile)
                    Catch
                        DoError("Could not migrate file to the set storage directory. Verify sufficent disk space exists and you have correct permissions.")
                        Exit Sub
                    End Try
                End If
            End If
            musicList.Items.Add(theFile)
        End If
        If musicList.Items.Count > 1 Then
            UpMusicButton.Enabled = True
            DownMusicButton.Enabled = True
        End If
    End Sub

    Private Sub RemoveMusicButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RemoveMusicButton.Click
        ' The Remove button stays disabled until a new item is selected;
        ' musicList_SelectedIndexChanged turns it back on.
        musicList.Items.Remove(musicList.SelectedItem)
        RemoveMusicButton.Enabled = False
        ' An empty playlist cannot be played, and fewer than two items cannot be reordered, so
        ' those buttons follow the count.
        If musicList.Items.Count = 0 Then
            Me.PlayButton.Enabled = False
        End If
        If musicList.Items.Count < 2 Then
            UpMusicButton.Enabled = False
            DownMusicButton.Enabled = False
        End If
    End Sub

    Private Sub RemoveMessageButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RemoveMessageButton.Click
        messageList.Items.Remove(messageList.SelectedItem)
        RemoveMessageButton.Enabled = False
        If messageList.Items.Count < 2 Then
            UpMessageButton.Enabled = False
            DownMessageButton.Enabled = False
        End If
    End Sub

    Private Sub UpMusicButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UpMusicButton.Click
        ' Swaps the selected track with the one above it and moves the selection along with it. An
        ' index below 1 means either no selection (-1) or the top item, and both return early.
        Dim selInd As Integer = musicList.SelectedIndex
        Dim tempString As String
        If selInd < 1 Then
            Exit Sub
        End If
        tempString = musicList.Items.Item(selInd - 1)
        musicList.Items.Item(selInd - 1) = musicList.Items.Item(selInd)
        musicList.Items.Item(selInd) = tempString
        ' Setting SelectedIndex raises musicList_SelectedIndexChanged, which also moves musicIndex
        ' to the new position.
        musicList.SelectedIndex = selInd - 1
    End Sub

    Private Sub DownMusicButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DownMusicButton.Click
        Dim selInd As Integer = musicList.SelectedIndex
        Dim tempString As String
        ' The last item cannot move down. For example, with 3 items the selected index 2 is not
        ' below 2, so the method returns.
        If selInd >= musicList.Items.Count - 1 Then
            Exit Sub
        End If
        tempString = musicList.Items.Item(selInd + 1)
        musicList.Items.Item(selInd + 1) = musicList.Items.Item(selInd)
        musicList.Items.Item(selInd) = tempString
        musicList.SelectedIndex = selInd + 1
    End Sub

    Private Sub UpMessageButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UpMessageButton.Click
        ' Same swap as UpMusicButton_Click, applied to messageList.
        Dim selInd As Integer = messageList.SelectedIndex
        Dim tempString As String
        If selInd < 1 Then
            Exit Sub
        End If
        tempString = messageList.Items.Item(selInd - 1)
        messageList.Items.Item(selInd - 1) = messageList.Items.Item(selInd)
        messageList.Items.Item(selInd) = tempString
        messageList.SelectedIndex = selInd - 1
    End Sub

    Private Sub DownMessageButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DownMessageButton.Click
        ' Same swap as DownMusicButton_Click, applied to messageList.
        Dim selInd As Integer = messageList.SelectedIndex
        Dim tempString As String
        If selInd >= messageList.Items.Count - 1 Then
            Exit Sub
        End If
        tempString = messageList.Items.Item(selInd + 1)
        messageList.Items.Item(selInd + 1) = messageList.Items.Item(selInd)
        messageList.Items.Item(selInd) = tempString
        messageList.SelectedIndex = selInd + 1
    End Sub

#End Region

#Region "Playing and stopping messages"
    Private Sub PlayButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PlayButton.Click
        DoPlay()
    End Sub

    Private Sub StopButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles StopButton.Click
        DoStop()
    End Sub

    Private Sub DiscoverTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DiscoverTimer.Tick
        ' The timer is stopped while GetMessages runs and restarted afterwards, so the next poll
        ' is timed from the end of this fetch. Unchecking the box ends polling at the next tick.
        DiscoverTimer.Stop()
        If AutoDiscoverCheckBox.Checked = True Then
            ' Val reads the leading number of the mailbox text, so "123abc" gives 123. Messages
            ' are fetched into the storage folder, and theNBX_Status adds each downloaded file to
            ' messageList.
            theNBX.GetMessages(Val(MailboxNumberTextBox.Text), MailboxPasswordTextBox.Text, SaveToTextBox.Text, True)
            DiscoverTimer.Start()
        End If
    End Sub

#End Region

#Region "NBX API functions"
    Private Sub theNBX_Status(ByVal status As NBX.NBXStatus, ByVal data As String) Handles theNBX.Status
        Dim currentFile As String
        Dim ofFile As String
        Dim precent As Double
        Dim outOf As Double
        If status = NBX.NBXStatus.MSGDOWNLOADED Then
            ' MSGDOWNLOADED carries the saved path. Only its last segment is listed, so
            ' "C:\OHM\msg1.wav" adds "msg1.wav", matching how the other list entries are stored.
            currentFile = data.Substring(data.LastIndexOf("\") + 1, data.Length - data.LastIndexOf("\") - 1)
            messageList.Items.Add(currentFile)
        ElseIf status = NBX.NBXStatus.MSGERROR And data <> "2" Then
            DoError("There was an error communicating with the NBX.  This is normally caused by an interrupted network connection, or an extremely long message." & vbCrLf & "The specific error code is 0x" & data & ".")
        ElseIf status = NBX.NBXStatus.MSGNEWMESSAGE Then
            ' MSGNEWMESSAGE carries "current_total": "3_7" shows "Downloading message 3 of 7..."
            ' and resets the bar for the new file.
            currentFile = data.Substring(0, data.IndexOf("_"))
            ofFile = data.Substring(data.IndexOf("_") + 1, data.Length - (data.IndexOf("_") + 1))
            Me.StatusTextBox.Text = "Downloading message " & currentFile & " of " & ofFile & "..."
            ' Update repaints the text box at once, because the download runs on the UI thread and
            ' ordinary repaints wait until it ends.
            Me.StatusTextBox.Update()
            Me.downloadProgress.Value = 0
        ElseIf status = NBX.NBXStatus.MSGDOWNLOADING Then
            ' MSGDOWNLOADING carries "done_total". A negative done value resets the status, done
            ' below total sets a percentage, for example "250_1000" gives 25, and anything else
            ' sets 101.
            precent = Val(data.Substring(0, data.IndexOf("_")))
            outOf = Val(data.Substring(data.IndexOf("_") + 1, data.Length - (data.IndexOf("_") + 1)))
            If precent < 0 Then
                Me.StatusTextBox.Text = "Ready."
                Me.StatusTextBox.Update()
                Me.downloadProgress.Value = 0
            ElseIf precent < outOf Then
                Me.downloadProgress.Value = Int((precent / outOf) * 100)
            Else
                Me.downloadProgress.Value = 101
            End If
        End If
    End Sub

#End Region

#Region "Playing, Scrolling Volume and repeating play message functions"
    Private Sub PlayNext()
        ' Picks the next track index and starts it playing. DoPlay and Timer2_Tick call it, and it
        ' depends on musicIndex being kept current by them.
        Dim nextSong As Integer = 0

        If musicIsShuffle.Checked Then
            If musicList.Items.Count > 1 Then
                Do
                    ' Redraws until the pick differs from the current index, so shuffle never
                    ' repeats a track twice in a row. With a single track it would loop forever,
                    ' hence the Count > 1 test and the fixed index 0 otherwise.
                    nextSong = Int(Rnd() * musicList.Items.Count)
                Loop Until nextSong <> musicIndex
                musicIndex = nextSong
            Else
                musicIndex = 0
            End If
        Else
            ' Linear order wraps around: with 3 tracks, index 2 becomes 3, which exceeds 2, so
            ' playback returns to 0.
            musicIndex += 1
            If musicIndex > musicList.Items.Count - 1 Then
                musicIndex = 0
            End If
        End If
        ' List entries hold only file names, so the storage folder path, which ends in a
        ' backslash, is prefixed to each one.
        wmp.URL = Me.SaveToTextBox.Text & musicList.Items(musicIndex)
        wmp.settings.volume = musicVolumeTrack.Value
        ' The player gets the music slider value, while the wave-out device gets the message
        ' slider value again before playback starts.
        SetVolume(messageVolTrack.Value)
        wmp.Ctlcontrols.play()
        StatusTextBox.Text = "Playing: " & musicList.Items(musicIndex)

    End Sub

    Private Sub wmp_ErrorEvent(ByVal sender As Object, ByVal e As System.EventArgs) Handles wmp.ErrorEvent
        ' The error is classified by searching its description text. A sound-device failure stops
        ' playback, an unplayable file is dropped from the list, and any other error stops
        ' playback with the raw text.
        If wmp.Error.Item(0).errorDescription.Contains("problem with your sound device") Then
            MsgBox("NBX On Hold Marketing cannot play sound because windows is reporting an error that usually indicates one of two things:" & vbCrLf & "1.) If you have connected to this machine via remote desktop, you must choose the option to 'leave audio at remote computer'" & vbCrLf & "2.) Your sound card is improperly installed, or the Windows Audio Service is stopped." & vbCrLf & "If you know remote desktop is not the reason, Start->Run->services.msc, and ensure the Windows Audio Service has started.", MsgBoxStyle.Critical, "NBX On Hold Marketing Error")
            DoError("Sound device error. See extended error information in popup window.")
            DoStop()
        ElseIf wmp.Error.Item(0).errorDescription.Contains("Windows Media Player cannot play the file.") Then
            ' The failing entry is the one at musicIndex, the track PlayNext last started.
            DoError(musicList.Items(musicIndex) & " could not be found or is invalid, and was automatically removed from the playlist.")
            DoStop()
            musicList.Items.RemoveAt(musicIndex)
            RemoveMusicButton.Enabled = False
            If musicList.Items.Count = 0 Then
                PlayButton.Enabled = False
            End If
            If musicList.Items.Count < 2 Then
                UpMusicButton.Enabled = False
                DownMusicButton.Enabled = False
            End If
            If musicList.Items.Count > 0 Then
                ' Playback restarts through DoPlay, which starts from the current selection rather
                ' than from the removed track's position.
                DoPlay()
            End If
        Else
            DoError("NBX On hold Marketing cannot play due to an unknown error with your windows sound system. The specific error returned by windows is " & vbCrLf & """" & wmp.Error.Item(0).errorDescription & """")
            DoStop()
        End If
    End Sub

    Private Sub wmp_PlayStateChange(ByVal sender As Object, ByVal e As AxWMPLib._WMPOCXEvents_PlayStateChangeEvent) Handles wmp.PlayStateChange

        ' One state value starts Timer2, so that the next track is started from the timer tick
        ' rather than from inside this event handler. Two other values keep playStop in step with
        ' playback.
        If e.newState = 8 Then
            Timer2.Start()
        ElseIf e.newState = 3 Then
            playStop = False
        ElseIf e.newState = 1 Then
            playStop = True
        End If
    End Sub

    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        ' The timer fires once per finished track. After Stop, stopPress is True and the playlist
        ' does not advance.
        Timer2.Stop()
        If stopPress = False Then
            PlayNext()
        End If
    End Sub

    Private Sub musicList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles musicList.SelectedIndexChanged
        ' Keeps musicIndex equal to the selection, so that DoPlay and the remove logic use the
        ' highlighted track.
        musicIndex = musicList.SelectedIndex
        RemoveMusicButton.Enabled = True
    End Sub

    Private Sub messageList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles messageList.SelectedIndexChanged
        ' A chosen message also sets where linear message order continues: the next tick plays the
        ' item after it.
        messageIndex = messageList.SelectedIndex
        PreviewButton.Enabled = True
        RemoveMessageButton.Enabled = True
    End Sub

    Private Sub ExitToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem.Click
        Application.Exit()
    End Sub

    Private Sub sysTray_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles sysTray.DoubleClick
        Me.Show()

    End Sub

    Private Sub GroupBox3_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GroupBox3.Enter

    End Sub

    Private Sub TrackBar1_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrackBar1.Scroll
        ' The slider gives the seconds between messages; the timer takes milliseconds, for example
        ' 45 becomes 45000.
        intervalLabel.Text = Trim(Str(TrackBar1.Value))
        messageTimer.Interval = TrackBar1.Value * 1000
    End Sub

    Private Sub ExitToolStripMenuItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ExitToolStripMenuItem1.Click
        Application.Exit()
    End Sub
#End Region

#Region "Error handler"
    Private Sub DoError(ByVal theText As String)
        ' Every error goes two ways: a four-second tray balloon, and a line appended to
        ' nbxohmlog.txt in the current working directory.
        sysTray.BalloonTipIcon = ToolTipIcon.Error
        sysTray.BalloonTipText = "ERROR: " & theText
        sysTray.BalloonTipTitle = "Music On Hold Error"
        ' Today carries no time of day, so log entries show the date the error happened but not
        ' the time.
        My.Computer.FileSystem.WriteAllText("nbxohmlog.txt", "ERROR: " & theText & " at " & Today.ToString, True)
        sysTray.ShowBalloonTip(4000)
    End Sub
#End Region

#Region "Dial In Interface"
    Private Sub TabControl1_Selecting(ByVal sender As Object, ByVal e As System.Windows.Forms.TabControlCancelEventArgs) Handles TabControl1.Selecting
        ' Selecting tab 1 from anywhere except tab 2 re-checks the storage folder, connects to the
        ' NBX, fetches messages and resets the player controls. Arriving from tab 2 skips all of
        ' that.
        If e.TabPageIndex = 1 Then
            If cameFromScriptTab = False Then
                theNBX.Address = NBXAddressTextBox.Text
                ' A path without a drive letter cancels the switch, but the steps below still run.
                If Me.SaveToTextBox.Text.Contains(":") = False Then
                    DoError("Not a valid file storage location.")
                    e.Cancel = True
                End If
                If SaveToTextBox.Text.Length > 0 AndAlso SaveToTextBox.Text(SaveToTextBox.Text.Length - 1) <> "\" Then
                    ' Same trailing-backslash rule as in Form1_Load, since file paths are built by
                    ' concatenation.
                    Me.SaveToTextBox.Text &= "\"
                End If
                If My.Computer.FileSystem.DirectoryExists(Me.SaveToTextBox.Text) = False Then
                    Try
                        Me.musicList.Items.Clear()
                        Me.messageList.Items.Clear()
                        My.Computer.FileSystem.CreateDirectory(Me.SaveToTextBox.Text)
                        MsgBox("Created new folder """ & Me.SaveToTextBox.Text & """", MsgBoxStyle.Information, "Information")
                    Catch
                        DoError("Not a valid file storage location, or insufficent rights to create folder.")
                    End Try
                End If
                Me.StatusTextBox.Text = "Connecting to NBX..."
                Me.StatusTextBox.Update()
                ' The tabs are disabled while GetMessages blocks the UI thread, so the user cannot
                ' switch tabs in the middle of a fetch.
                Me.TabControl1.Enabled = False
                ' On failure, GetLastError chooses the message shown. Any failure keeps the user
                ' on the current tab; success starts background polling.
                If NBX.NBXError.NBXERROR_OK <> theNBX.GetMessages(Val(MailboxNumberTextBox.Text), MailboxPasswordTextBox.Text, SaveToTextBox.Text, True) Then
                    Select Case theNBX.GetLastError
                        Case NBX.NBXError.NBXERROR_BADCREDENTIALS
                            DoError("Cannot authenticate with given credentials. Check your mailbox number and password for accuracy.")
                        Case NBX.NBXError.NBXERROR_NOCONNECT
                            DoError("Cannot connect to NBX. Check the accuracy of the address for the NBX and your computer's network settings.")
                    End Select
                    e.Cancel = True
                Else
                    ' playStop is cleared here but set back to True a few steps later, so after
                    ' this block it always reads True.
                    playStop = False
                    DiscoverTimer.Start()
                End If
                My.Settings.Save()
                Me.StatusTextBox.Text = "Ready."
                Me.TabControl1.Enabled = True
                If musicList.Items.Count > 0 Then Me.PlayButton.Enabled = True
                If musicList.Items.Count > 1 Then Me.UpMusicButton.Enabled = True : Me.DownMusicButton.Enabled = True
                If messageList.Items.Count > 1 Then Me.UpMessageButton.Enabled = True : Me.DownMessageButton.Enabled = True
                ' Whatever happens, the player ends up stopped and editable: Stop is disabled, the
                ' list and Add are enabled, and Preview waits for a selection.
                Me.StopButton.Enabled = False
                playStop = True
                If musicList.Items.Count > 0 Then Me.PlayButton.Enabled = True
                Me.musicList.Enabled = True
                Me.AddMusicButton.Enabled = True
                Me.PreviewButton.Enabled = False
                skipStopWarning = False
            End If
            cameFromScriptTab = False
        ElseIf e.TabPageIndex = 0 Then  'dealing with exiting the control panel

            ' Switching to tab 0 while music or a message is playing asks first. Only a Yes answer
            ' stops playback; No or Cancel keeps the current tab.
            If (playingMessage Or playStop = False) And skipStopWarning = False Then
                If MsgBox("Warning: Music is playing. Stop music?", MsgBoxStyle.YesNoCancel, "Are you sure?") <> MsgBoxResult.Yes Then
                    e.Cancel = True
                    Exit Sub
                Else
                    DoStop()
                End If
            End If
            skipStopWarning = False
            ' A message plays synchronously on the UI thread, and while one is playing the switch
            ' is always refused.
            If playingMessage = True Then e.Cancel = True
            cameFromScriptTab = False
        ElseIf e.TabPageIndex = 2 Then
            ' Tab 2 needs the web server; without it the switch is cancelled.
            If Me.canGoScriptTab Then
                Me.cameFromScriptTab = True
            Else
                e.Cancel = True
                MsgBox("This functionality requires the internal webserver.", MsgBoxStyle.Exclamation, "Sorry")
            End If
        End If

    End Sub
    Private Sub messageTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles messageTimer.Tick
        ' Plays the next message between music tracks. The timer is stopped for the length of the
        ' message and restarted afterwards, so each interval is counted from the end of the
        ' previous message.
        Dim nextSong As Integer = 0

        If messageList.Items.Count > 0 Then
            messageTimer.Stop()
            playingMessage = True
            ' Music is lowered to 25 while the message plays and restored to the slider value
            ' afterwards.
            wmp.settings.volume = 25
            If MessagesIsShuffle.Checked Then
                If messageList.Items.Count > 1 Then
                    ' Same pick rules as PlayNext: shuffle avoids repeating the last message, and
                    ' linear order wraps, so with 2 messages the index goes 0, 1, 0.
                    Do
                        nextSong = Int(Rnd() * messageList.Items.Count)
                    Loop Until nextSong <> messageIndex
                    messageIndex = nextSong
                Else
                    messageIndex = 0
                End If
            Else
                messageIndex += 1
                If messageIndex > messageList.Items.Count - 1 Then
                    messageIndex = 0
                End If
            End If
            Me.MessagePlayingLabel.Visible = True
            ' Update forces the label to draw now, because the synchronous PlaySound call below
            ' keeps the UI thread busy until the message ends.
            Me.MessagePlayingLabel.Update()
            Me.TabControl1.Enabled = False
            Try
                ' Without an async flag, PlaySound blocks until the file finishes. A zero return,
                ' such as for a missing file, becomes an exception so that the catch block removes
                ' the entry.
                If PlaySound(Me.SaveToTextBox.Text & messageList.Items(messageIndex), 0, SND_FILENAME Or SND_NODEFAULT) = 0 Then Throw New FileNotFoundException()
            Catch
                DoError(messageList.Items(messageIndex) & " could not be found, and was removed from the message list.")
                messageList.Items.RemoveAt(messageIndex)
                RemoveMessageButton.Enabled = False
                If messageList.Items.Count < 2 Then
                    UpMessageButton.Enabled = False
                    DownMessageButton.Enabled = False
                End If
            End Try
            MessagePlayingLabel.Visible = False
            TabControl1.Enabled = True
            playingMessage = False
            wmp.settings.volume = musicVolumeTrack.Value
            ' The timer starts again only if messages remain; after the last one is removed,
            ' messages stay off until more are added.
            If messageList.Items.Count > 0 Then
                messageTimer.Start()
            End If
        Else
            messageTimer.Stop()
        End If
    End Sub

    Private Sub musicVolumeTrack_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles musicVolumeTrack.Scroll
        wmp.settings.volume = musicVolumeTrack.Value
    End Sub

    Private Sub messageVolTrack_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles messageVolTrack.Scroll
        ' Changing the message volume sets the wave-out level at once, before the next message
        ' plays.
        SetVolume(messageVolTrack.Value)
    End Sub

    Private Sub PreviewButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PreviewButton.Click
        ' Previews the selected message synchronously. The range test keeps the index valid after
        ' items were removed or reordered.
        If messageList.Items.Count > 0 And messageIndex > -1 And messageIndex < messageList.Items.Count Then
            Me.TabControl1.Enabled = False
            PlaySound(Me.SaveToTextBox.Text & messageList.Items(messageIndex), 0, SND_FILENAME)
            Me.TabControl1.Enabled = True
        End If
    End Sub

    Private Sub AutoDiscoverCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AutoDiscoverCheckBox.CheckedChanged
        ' Checking the box starts polling; unchecking it is handled by DiscoverTimer_Tick, which
        ' does not restart itself.
        If AutoDiscoverCheckBox.Checked Then
            DiscoverTimer.Start()
        End If
    End Sub

    Private Sub DiscoverMessages_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DiscoverMessages.Click
        ' Manual fetch: the tabs are disabled while GetMessages blocks, and the status text is
        ' repainted at once.
        Me.TabControl1.Enabled = False
        Me.StatusTextBox.Text = "Connecting to NBX..."
        Me.StatusTextBox.Update()
        theNBX.GetMessages(Val(MailboxNumberTextBox.Text), MailboxPasswordTextBox.Text, SaveToTextBox.Text, True)
        Me.StatusTextBox.Text = "Ready."
        Me.TabControl1.Enabled = True
    End Sub

    Private Sub RenameCMSItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RenameCMSItem.Click
        Dim selInd As Integer
        Dim strExt As String
        Dim newName As String = String.Empty
        selInd = Me.messageList.SelectedIndex
        If selInd <> -1 Then
            ' The extension runs from the last "." to the end: "promo.old.mp3" gives ".mp3" and
            ' the suggested name "promo.old".
            strExt = Me.messageList.Items.Item(selInd).ToString.Substring(Me.messageList.Items.Item(selInd).ToString.LastIndexOf("."), Me.messageList.Items.Item(selInd).ToString.Length - Me.messageList.Items.Item(selInd).ToString.LastIndexOf("."))
            Dim nameWOExt As String = Me.messageList.Items.Item(selInd).ToString.Substring(0, Me.messageList.Items.Item(selInd).ToString.LastIndexOf("."))
            newName = InputBox("Please enter a new name for this message. Do not include an extension (like .mp3):", "Rename message", nameWOExt)
            If newName = "" Then Exit Sub
            ' Anything the user types after a last "." is cut off and the old extension is kept:
            ' "new.wav" becomes "new.mp3".
            If newName.Contains(".") Then newName = newName.Substring(0, newName.LastIndexOf("."))
            newName &= strExt
            Try
                ' The file on disk is renamed first; the list entry changes only when the move
                ' succeeds, so list and disk stay in step.
                My.Computer.FileSystem.MoveFile(Me.SaveToTextBox.Text & Me.messageList.Items.Item(selInd).ToString, Me.SaveToTextBox.Text & newName)
                Me.messageList.Items.Item(selInd) = newName
            Catch
                MsgBox("Bad filename or not enough permission.", MsgBoxStyle.Critical, "Error")
            End Try
        End If
    End Sub

#End Region

#Region "Web Interface"
    ''' <summary>
    ''' Signature used with Control.Invoke to run DoWebRequest on the UI thread with the parsed
    ''' request parts.
    ''' </summary>
    Private Delegate Sub DoWebRequestDelegate(ByVal requestPart() As String, ByVal request As HttpListenerRequest, ByVal response As HttpListenerResponse)

    ''' <summary>
    ''' Runs on the background thread. It loads the page templates, then answers HTTP requests one
    ''' at a time. Commands pass through Invoke so that all list and player changes happen on the UI
    ''' thread, and any uncaught error ends the server for good.
    ''' </summary>
    Private Sub webController()
        Dim webServer As New HttpListener
        Dim requestParts() As String = {"NONE"}
        Dim i As Integer
        Dim currentString As String
        Dim bodyBuffer() As Byte
        Try
            ' The template files are read by relative path from the current working directory. If
            ' any one is missing, the server never starts and tab 2 is blocked.
            webPages(PageCodes.PAGE_MAIN) = My.Computer.FileSystem.ReadAllText("main.html")
            webPages(PageCodes.PAGE_ADDSONG) = My.Computer.FileSystem.ReadAllText("addsong.html")
            webPages(PageCodes.PAGE_ADDMESSAGE) = My.Computer.FileSystem.ReadAllText("addmessage.html")
            webPages(PageCodes.PAGE_REMMESSAGE) = My.Computer.FileSystem.ReadAllText("remmessage.html")
            webPages(PageCodes.PAGE_REMSONG) = My.Computer.FileSystem.ReadAllText("remsong.html")
            webPages(PageCodes.PAGE_ORDERMUSIC) = My.Computer.FileSystem.ReadAllText("ordermusic.html")
            webPages(PageCodes.PAGE_ORDERMESSAGE) = My.Computer.FileSystem.ReadAllText("ordermessage.html")
            webPages(PageCodes.PAGE_SCRIPTGEN) = My.Computer.FileSystem.ReadAllText("scriptgen.html")
            webPages(PageCodes.PAGE_RECORDMESSAGE) = My.Computer.FileSystem.ReadAllText("recordmessage.html")
            nbxOhmLogo = My.Computer.FileSystem.ReadAllBytes("nbxohmlogo.jpg")
        Catch
            DoError("There was a problem locating and reading all the files required for the NBX OHM web interface. The NBX OHM web interface could not start.")
            canGoScriptTab = False
            Exit Sub
        End Try
        ' The listener answers only on the loopback address, on this fixed port.
        webServer.Prefixes.Add("http://127.0.0.1:10406/")
        ' Each request is checked with AuthenticationSchemeForClient, which always allows
        ' anonymous access.
        webServer.AuthenticationSchemeSelectorDelegate = _
            New AuthenticationSchemeSelector(AddressOf AuthenticationSchemeForClient)
        Try
            webServer.Start()

            Do While True
                ' Reset on every pass, so that a request with no "_" in it is routed to the
                ' static-page branch, even after an earlier request replaced the array.
                requestParts(0) = "NONE"
                ' Blocks this thread until the next request arrives.
                Dim context As HttpListenerContext = webServer.GetContext()
                Dim request As HttpListenerRequest = context.Request
                Dim response As HttpListenerResponse = context.Response
                Dim requestString As String
                If request.Url.ToString.LastIndexOf("/") = request.Url.ToString.Length - 1 Then
                    requestString = ""
                Else
                    requestString = request.Url.ToString.Substring(request.Url.ToString.LastIndexOf("/") + 1, request.Url.ToString.Length - (request.Url.ToString.LastIndexOf("/") + 1))
                End If

                If requestString.Contains("_") Then
                    requestParts = requestString.Split("_")
                    ' File names may themselves contain "_". "CMD_REMSONG_my_song.mp3" splits into
                    ' four parts, and parts 3 and up are joined back onto part 2 to give
                    ' "my_song.mp3".
                    If requestParts.GetUpperBound(0) > 2 Then
                        For i = 3 To requestParts.GetUpperBound(0)
                            requestParts(2) &= "_" & requestParts(i)
                        Next
                    End If
                End If
                If requestParts(0) = "NONE" Then
                    Select Case request.HttpMethod
                        Case "GET"
                            ' A GET with no command returns the logo for its exact name and the
                            ' main page for any other path.
                            Select Case requestString
                                Case "nbxohmlogo.jpg"
                                    response.ContentLength64 = nbxOhmLogo.Length
                                    Dim output As System.IO.Stream = response.OutputStream
                                    output.Write(nbxOhmLogo, 0, nbxOhmLogo.Length)
                                    output.Close()
                                Case Else
                                    currentString = webPages(PageCodes.PAGE_MAIN)
                                    Dim buffer() As Byte = System.Text.Encoding.UTF8.GetBytes(currentString)
                                    response.ContentLength64 = buffer.Length
                                    response.AddHeader("cache-request-directive", "no-cache")
                                    Dim output As System.IO.Stream = response.OutputStream
                                    output.Write(buffer, 0, buffer.Length)
                                    output.Close()
                            End Select
                        Case "POST"
                            ' A POST is a multipart form upload. Its body is read whole, the first
                            ' file part is saved into the storage folder, and the request is then
                            ' replayed as an ADDSONG or ADDMESSAGE command.
                            If request.HasEntityBody Then
                                Dim bstream As System.IO.Stream = request.InputStream
                                Dim br As New System.IO.BinaryReader(request.InputStream)
                                ReDim bodyBuffer(request.ContentLength64)
                                Try
                                    ' ReadBytes takes exactly the declared length. A failed read
                                    ' logs the client address, closes the response and waits for
                                    ' the next request.
                                    bodyBuffer = br.ReadBytes(request.ContentLength64)
                                Catch
                                    DoError("There is something funny going on with a webclient at " & request.RemoteEndPoint.Address.ToString)
                                    br.Close()
                                    response.Close()
                                    Continue Do
                                End Try

                                br.Close()
                                Dim Data As bodyInfo = GrabMimeBinary(bodyBuffer)
                                ' Only a part named "file" with a file name is written, replacing
                                ' any existing file of that name.
                                If Data.tagName = "file" And Data.fileName <> "" Then
                                    My.Computer.FileSystem.WriteAllBytes(Me.SaveToTextBox.Text & Data.fileName, Data.fileData, False)
                                End If
                                ReDim requestParts(3)
                                requestParts(0) = "CMD"
                                If Data.fileName = "" Then requestParts(0) = "GO" 'no file chosen: the add page again
                                If AddSongOrMessage Then
                                    requestParts(1) = "ADDSONG"
                                Else
                                    requestParts(1) = "ADDMESSAGE"
                                End If
                                requestParts(2) = Data.fileName
                                ' Invoke waits until DoWebRequest has written the response on the
                                ' UI thread, so the response is complete before it is closed
                                ' below.
                                Me.Invoke(New DoWebRequestDelegate(AddressOf Me.DoWebRequest), requestParts, request, response)
                                bstream.Close()
                                br.Close()
                            End If
                        Case Else
                            DoError("There is something funny going on with a webclient at " & request.RemoteEndPoint.Address.ToString)
                    End Select

                Else

                    ' Any request whose name contains "_" goes straight to DoWebRequest; its first
                    ' part decides between CMD, GO or an error.
                    Me.Invoke(New DoWebRequestDelegate(AddressOf Me.DoWebRequest), requestParts, request, response)

                End If
                response.Close() 'ends every request, also those that an error branch left unanswered

            Loop
        Catch
            ' Once the listener fails, the loop does not restart, and tab 2 is blocked until the
            ' program runs again.
            DoError("The NBX OHM web interface had a critical error and had to be shut down.  On Hold Music will continue without web functinality until restarted.")
            canGoScriptTab = False
        End Try
    End Sub

    ''' <summary>
    ''' Pulls the field name, file name and file bytes out of a multipart body. It uses the body's
    ''' first line as the boundary and the part's Content-Type line to find where the data starts.
    ''' </summary>
    Private Function GrabMimeBinary(ByVal theData() As Byte) As bodyInfo
        Dim boundary As String
        Dim nextLine As Long
        Dim firstZeroByte As Long
        Dim binarySize As Long
        Dim theString As String
        ' Static keeps the value between calls; each call overwrites all three fields before it
        ' returns.
        Static returnData As bodyInfo
        theString = Encoding.ASCII.GetString(theData)
        ' In multipart bodies the first line is the boundary delimiter, and the same text appears
        ' again, after a CRLF, at the end of the data.
        boundary = theString.Substring(0, theString.IndexOf(vbCrLf))
        ' "name=" plus 6 skips past the opening quote, and the text runs up to the closing quote
        ' and ";": from name="file"; it gives "file".
        returnData.tagName = StringSection(theString, theString.IndexOf("name=") + 6, """;")
        ' Likewise "filename=" plus 10 skips past its opening quote. The last step strips any
        ' client path, so "C:\x\a.mp3" becomes "a.mp3".
        returnData.fileName = StringSection(theString, theString.IndexOf("filename=") + 10, """" & vbCrLf)
        returnData.fileName = returnData.fileName.Substring(returnData.fileName.LastIndexOfAny(New Char() {"\"c, "/"c}) + 1)
        nextLine = IndexOfStringInByteArray(theData, "Type: ", 0)
        ' The position moves past the CRLF that ends the Content-Type line. If the next byte is
        ' 13, it is the CR of the blank separator line, and two more bytes are skipped to reach
        ' the data.
        nextLine = IndexOfStringInByteArray(theData, vbCrLf, nextLine) + vbCrLf.Length
        If theData(nextLine) = 13 Then
            nextLine = nextLine + 2
        End If

        ' The data is followed by CRLF and the boundary, so the boundary index minus 3 is the last
        ' data byte. For example, data at 100 to 103, CRLF at 104 and 105, and the boundary at 106
        ' give 103.
        firstZeroByte = IndexOfStringInByteArray(theData, boundary, nextLine) - 3

        ' binarySize is one less than the byte count: in the example it is 103 - 100 = 3. ReDim to
        ' upper bound 3 and a copy of 3 + 1 bytes take all four bytes.
        binarySize = firstZeroByte - nextLine
        ReDim returnData.fileData(binarySize)
        Array.ConstrainedCopy(theData, nextLine, returnData.fileData, 0, binarySize + 1)
        Return returnData
    End Function

    'Input: a haystack of a string, an index to start at and a term to search for
    'Output: A string section bounded at start by the index and bounded at the end by the term string
    'Note: if term string falls at index, then it will output a substring of a null length, and carriage positioning will need to be enhanced.
    Public Function StringSection(ByVal haystack As String, ByVal startIdx As Integer, ByVal termString As String) As String
        ' Finds the terminator at or after startIdx and returns the text in between. If the
        ' terminator is missing, the length is negative and Substring throws.
        Dim termIdx As Integer = haystack.IndexOf(termString, startIdx)
        Return haystack.Substring(startIdx, termIdx - startIdx)
    End Function

    ''' <summary>
    ''' Returns the byte index of the first match of the ASCII needle at or after start, or -1. Each
    ''' byte is compared with Asc of the expected needle character, and a mismatch resets the
    ''' partial match to zero.
    ''' </summary>
    Public Function IndexOfStringInByteArray(ByVal haystack() As Byte, ByVal needle As String, ByVal start As Long) As Long
        Dim needleIdx As Long
        For haystackIdx As Long = start To haystack.Length - 1
            If haystack(haystackIdx) = Asc(needle(needleIdx)) Then
                If needleIdx = needle.Length - 1 Then
                    ' The match start is the current position minus the characters already
                    ' matched: for "ab" in "xab", the final "b" is at 2 with needleIdx 1, so the
                    ' result is 1.
                    Return haystackIdx - needleIdx
                Else
                    needleIdx += 1
                End If
            Else
                needleIdx = 0
            End If
        Next

        Return -1
    End Function

    ''' <summary>
    ''' Same scan as IndexOfStringInByteArray, but it keeps going after each full match and returns
    ''' the start of the last one. For "ab" in "abab" it returns 2. Resetting after a match keeps
    ''' matches from overlapping.
    ''' </summary>
    Public Function LastIndexOfStringInByteArray(ByVal haystack() As Byte, ByVal needle As String, ByVal start As Long) As Long
        Dim needleIdx As Long
        Dim lastIdxFound As Long = -1
        For haystackIdx As Long = start To haystack.Length - 1
            If haystack(haystackIdx) = Asc(needle(needleIdx)) Then
                If needleIdx = needle.Length - 1 Then
                    lastIdxFound = haystackIdx - needleIdx
                    needleIdx = 0
                Else
                    needleIdx += 1
                End If
            Else
                needleIdx = 0
            End If
        Next

        Return lastIdxFound
    End Function

    Private Sub DoPlay()
        ' Starts playback from the current selection, arms the message timer when messages exist,
        ' and locks the playlist controls until DoStop.
        If musicList.Items.Count = 0 Then
            Exit Sub
        End If
        If messageList.Items.Count > 0 Then
            messageTimer.Start()
        End If
        PlayButton.Enabled = False
        AddMusicButton.Enabled = False
        RemoveMusicButton.Enabled = False
        UpMusicButton.Enabled = False
        DownMusicButton.Enabled = False
        ' Clearing stopPress lets Timer2_Tick chain from one track to the next.
        stopPress = False
        musicList.Enabled = False
        ' PlayNext adds one before playing, so the index is set one below the selection: selecting
        ' item 2 plays item 2. With no selection, -1 - 1 = -2 becomes -1, and playback starts at
        ' 0.
        musicIndex = musicList.SelectedIndex - 1
        If musicIndex = -2 Then
            musicIndex = -1
        End If
        ' The same offset for messages: the first timed message is the selected one, or item 0
        ' when none is selected.
        messageIndex = messageList.SelectedIndex - 1
        If messageIndex = -2 Then
            messageIndex = -1
        End If
        PlayNext()
        StopButton.Enabled = True

    End Sub

    Private Sub DoStop()
        ' Stops the message timer and the player, and sets stopPress so that no queued Timer2 tick
        ' starts another track. The Remove button stays off until a new selection is made.
        messageTimer.Stop()
        StopButton.Enabled = False
        stopPress = True
        wmp.Ctlcontrols.stop()
        PlayButton.Enabled = True
        musicList.Enabled = True
        AddMusicButton.Enabled = True
        If musicList.Items.Count > 1 Then
            UpMusicButton.Enabled = True
            DownMusicButton.Enabled = True
        End If
        StatusTextBox.Text = "Ready."
    End Sub

    ''' <summary>
    ''' Runs on the UI thread through Invoke. CMD commands change the lists or playback, then answer
    ''' with the main page or an updated order page. GO commands only serve a page, and anything
    ''' else is logged with the client address.
    ''' </summary>
    Private Sub DoWebRequest(ByVal requestParts() As String, ByVal request As HttpListenerRequest, ByVal response As HttpListenerResponse)
        Dim currentString As String
        If requestParts(0) = "CMD" Then

            Select Case requestParts(1)
                Case "STARTMUSIC"
                    ' Selecting tab 1 from tab 0 raises TabControl1_Selecting, so a web command
                    ' repeats the NBX connection and folder checks before it acts.
                    If Me.TabControl1.SelectedIndex = 0 Then Me.TabControl1.SelectTab(1)
                    DoPlay()
                    currentString = webPages(PageCodes.PAGE_MAIN)
                    Dim buffer() As Byte = System.Text.Encoding.UTF8.GetBytes(currentString)
                    response.ContentLength64 = buffer.Length
                    response.AddHeader("cache-request-directive", "no-cache")
                    Dim output As System.IO.Stream = response.OutputStream
                    output.Write(buffer, 0, buffer.Length)
                    output.Close()
                Case "STOPMUSIC"
                    DoStop()
                    currentString = webPages(PageCodes.PAGE_MAIN)
                    Dim buffer() As Byte = System.Text.Encoding.UTF8.GetBytes(currentString)
                    response.ContentLength64 = buffer.Length
                    response.AddHeader("cache-request-directive", "no-cache")
                    Dim output As System.IO.Stream = response.OutputStream
                    output.Write(buffer, 0, buffer.Length)
                    output.Close()
                ' The upload was already written into the storage folder by webController, so only
                ' the name is added here.
                Case "ADDSONG"
                    If Me.TabControl1.SelectedIndex = 0 Then Me.TabControl1.SelectTab(1)
                    musicList.Items.Add(requestParts(2))
                    If musicList.Items.Count > 1 Then
                        UpMusicButton.Enabled = True
                        DownMusicButton.Enabled = True
                    End If
                    currentString = webPages(PageCodes.PAGE_MAIN)
                    Dim buffer() As Byte = System.Text.Encoding.UTF8.GetBytes(currentString)
                    response.ContentLength64 = buffer.Length
                    response.AddHeader("cache-request-directive", "no-cache")
                    Dim output As System.IO.Stream = response.OutputStream
                    output.Write(buffer, 0, buffer.Length)
                    output.Close()
                Case "ADDMESSAGE"
                    If Me.TabControl1.SelectedIndex = 0 Then Me.TabControl1.SelectTab(1)
                    messageList.Items.Add(requestParts(2))
                    If messageList.Items.Count > 1 Then
                        ' As with the desktop Add button, messages start being timed once there
                        ' are two or more.
                        messageTimer.Start()
                        UpMessageButton.Enabled = True
                        DownMessageButton.Enabled = True
                    End If
                    currentString = webPages(PageCodes.PAGE_MAIN)
                    Dim buffer() As Byte = System.Text.Encoding.UTF8.GetBytes(currentString)
                    response.ContentLength64 = buffer.Length
                    response.AddHeader("cache-request-directive", "no-cache")
                    Dim output As System.IO.Stream = response.OutputStream
                    output.Write(buffer, 0, buffer.Length)
                    output.Close()
                Case "DISCOVER"
                    If Me.TabControl1.SelectedIndex = 0 Then Me.TabControl1.SelectTab(1)
                    Me.TabControl1.Enabled = False
                    Me.StatusTextBox.Text = "Connecting to NBX..."
                    Me.StatusTextBox.Update()
                    ' Blocks the UI thread and the web request until the fetch ends; new files
                    ' arrive through theNBX_Status.
                    theNBX.GetMessages(Val(MailboxNumberTextBox.Text), MailboxPasswordTextBox.Text, SaveToTextBox.Text, True)
                    Me.StatusTextBox.Text = "Ready."
                    Me.TabControl1.Enabled = True
                    currentString = webPages(PageCodes.PAGE_MAIN)
                    Dim buffer() As Byte = System.Text.Encoding.UTF8.GetBytes(currentString)
                    response.ContentLength64 = buffer.Length
                    response.AddHeader("cache-request-directive", "no-cache")
                    Dim output As System.IO.Stream = response.OutputStream
                    output.Write(buffer, 0, buffer.Length)
                    output.Close()
                Case "REMSONG"
                    If Me.TabControl1.SelectedIndex = 0 Then Me.TabControl1.SelectTab(1)
                    Dim wasPlaying As Boolean = False
                    ' Removing the track that is playing stops playback first and restarts it
                    ' afterwards. DoPlay then begins from the current selection.
                    If playStop = False Then
                        If requestParts(2) = musicList.Items(musicIndex) Then
                            DoStop()
                            wasPlaying = True
                        End If
                    End If
                    Try
                        musicList.Items.Remove(requestParts(2))
                    Catch
                    End Try
                    RemoveMusicButton.Enabled = False
                    If musicList.Items.Count = 0 Then
                        PlayButton.Enabled = False
                    End If
                    If musicList.Items.Count < 2 Then
                        UpMusicButton.Enabled = False
                        DownMusicButton.Enabled = False
                    End If
                    If wasPlaying And musicList.Items.Count > 0 Then DoPlay()
                    currentString = webPages(PageCodes.PAGE_MAIN)
                    Dim buffer() As Byte = System.Text.Encoding.UTF8.GetBytes(currentString)
                    response.ContentLength64 = buffer.Length
                    response.AddHeader("cache-request-directive", "no-cache")
                    Dim output As System.IO.Stream = response.OutputStream
                    output.Write(buffer, 0, buffer.Length)
                    output.Close()
                Case "REMMESSAGE"
                    If Me.TabControl1.SelectedIndex = 0 Then Me.TabControl1.SelectTab(1)
                    Try
                        messageList.Items.Remove(requestParts(2))
                    Catch
                    End Try
                    RemoveMessageButton.Enabled = False
                    If messageList.Items.Count < 2 Then
                        UpMessageButton.Enabled = False
                        DownMessageButton.Enabled = False
                    End If
                    currentString = webPages(PageCodes.PAGE_MAIN)
                    Dim buffer() As Byte = System.Text.Encoding.UTF8.GetBytes(currentString)
                    response.ContentLength64 = buffer.Length
                    response.AddHeader("cache-request-directive", "no-cache")
                    Dim output As System.IO.Stream = response.OutputStream
                    output.Write(buffer, 0, buffer.Length)
                    output.Close()
                Case "UPSONG"
                    If Me.TabControl1.SelectedIndex = 0 Then Me.TabControl1.SelectTab(1)
                    ' The index comes from the link, and Val turns a non-numeric value into 0. The
                    ' range test ignores indexes that are out of bounds, such as a stale link
                    ' after items were removed.
                    Dim selInd As Integer = Val(requestParts(2))
                    Dim tempString As String
                    If selInd > 0 And selInd < musicList.Items.Count Then
                        tempString = musicList.Items.Item(selInd - 1)
                        musicList.Items.Item(selInd - 1) = musicList.Items.Item(selInd)
                        musicList.Items.Item(selInd) = tempString
                        musicList.SelectedIndex = selInd - 1
                    End If
                    Dim i As Integer = 0
                    ' The order page is rebuilt after the swap, so each link carries the item's
                    ' new position. With [a, b, c] and CMD_UPSONG_2 the list becomes [a, c, b],
                    ' and the links read 0, 1, 2 again.
                    currentString = webPages(PageCodes.PAGE_ORDERMUSIC)
                    For Each song As String In musicList.Items
                        currentString &= "<br>" & song & " <a href=""CMD_UPSONG_" & Trim(Str(i)) & """>Move Up</a> <a href=""CMD_DOWNSONG_" & Trim(Str(i)) & """>Move Down</a>" & vbCrLf
                        i += 1
                    Next
                    currentString &= "</font></body></html>"
                    Dim buffer() As Byte = System.Text.Encoding.UTF8.GetBytes(currentString)
                    response.AddHeader("cache-request-directive", "no-cache")
                    response.ContentLength64 = buffer.Length
                    Dim output As System.IO.Stream = response.OutputStream
                    output.Write(buffer, 0, buffer.Length)
                    output.Close()
                Case "DOWNSONG"
                    If Me.TabControl1.SelectedIndex = 0 Then Me.TabControl1.SelectTab(1)
                    ' Only indexes from 0 up to Count minus 2 can move down; the last item cannot.
                    Dim selInd As Integer = Val(requestParts(2))
                    Dim tempString As String
                    If selInd >= 0 And selInd < musicList.Items.Count - 1 Then
                        tempString = musicList.Items.Item(selInd + 1)
                        musicList.Items.Item(selInd + 1) = musicList.Items.Item(selInd)
                        musicList.Items.Item(selInd) = tempString
                        musicList.SelectedIndex = selInd + 1
                    End If
                    Dim i As Integer = 0
                    currentString = webPages(PageCodes.PAGE_ORDERMUSIC)
                    For Each song As String In musicList.Items
                        currentString &= "<br>" & song & " <a href=""CMD_UPSONG_" & Trim(Str(i)) & """>Move Up</a> <a href=""CMD_DOWNSONG_" & Trim(Str(i)) & """>Move Down</a>" & vbCrLf
                        i += 1
                    Next
                    currentString &= "</font></body></html>"
                    Dim buffer() As Byte = System.Text.Encoding.UTF8.GetBytes(currentString)
                    response.AddHeader("cache-request-directive", "no-cache")
                    response.ContentLength64 = buffer.Length
                    Dim output As System.IO.Stream = response.OutputStream
                    output.Write(buffer, 0, buffer.Length)
                    output.Close()
                Case "UPMESSAGE"
                    If Me.TabControl1.SelectedIndex = 0 Then Me.TabControl1.SelectTab(1)
                    ' Same swap and redraw as UPSONG, applied to messageList with its own order
                    ' page.
                    Dim selInd As Integer = Val(requestParts(2))
                    Dim tempString As String
                    If selInd > 0 And selInd < messageList.Items.Count Then
                        tempString = messageList.Items.Item(selInd - 1)
                        messageList.Items.Item(selInd - 1) = messageList.Items.Item(selInd)
                        messageList.Items.Item(selInd) = tempString
                        messageList.SelectedIndex = selInd - 1
                    End If
                    Dim i As Integer = 0
                    currentString = webPages(PageCodes.PAGE_ORDERMESSAGE)
                    For Each song As String In messageList.Items
                        currentString &= "<br>" & song & " <a href=""CMD_UPMESSAGE_" & Trim(Str(i)) & """>Move Up</a> <a href=""CMD_DOWNMESSAGE_" & Trim(Str(i)) & """>Move Down</a>" & vbCrLf
                        i += 1
                    Next
                    currentString &= "</font></body></html>"
                    Dim buffer() As Byte = System.Text.Encoding.UTF8.GetBytes(currentString)
                    response.AddHeader("cache-request-directive", "no-cache")
                    response.ContentLength64 = buffer.Length
                    Dim output As System.IO.Stream = response.OutputStream
                    output.Write(buffer, 0, buffer.Length)
                    output.Close()
                Case "DOWNMESSAGE"
                    If Me.TabControl1.SelectedIndex = 0 Then Me.TabControl1.SelectTab(1)
                    ' Same swap and redraw as DOWNSONG, applied to messageList.
                    Dim selInd As Integer = Val(requestParts(2))
                    Dim tempString As String
                    If selInd >= 0 And selInd < messageList.Items.Count - 1 Then
                        tempString = messageList.Items.Item(selInd + 1)
                        messageList.Items.Item(selInd + 1) = messageList.Items.Item(selInd)
                        messageList.Items.Item(selInd) = tempString
                        messageList.SelectedIndex = selInd + 1
                    End If
                    Dim i As Integer = 0
                    currentString = webPages(PageCodes.PAGE_ORDERMESSAGE)
                    For Each song As String In messageList.Items
                        currentString &= "<br>" & song & " <a href=""CMD_UPMESSAGE_" & Trim(Str(i)) & """>Move Up</a> <a href=""CMD_DOWNMESSAGE_" & Trim(Str(i)) & """>Move Down</a>" & vbCrLf
                        i += 1
                    Next
                    currentString &= "</font></body></html>"
                    Dim buffer() As Byte = System.Text.Encoding.UTF8.GetBytes(currentString)
                    response.AddHeader("cache-request-directive", "no-cache")
                    response.ContentLength64 = buffer.Length
                    Dim output As System.IO.Stream = response.OutputStream
                    output.Write(buffer, 0, buffer.Length)
                    output.Close()
                Case Else
                    DoError("There is something funny going on with a webclient at " & request.RemoteEndPoint.Address.ToString)
            End Select
        ElseIf requestParts(0) = "GO" Then
            Select Case requestParts(1)
                Case "RECORD"
                    ' The record page needs the extension setting; the MSGMAILBOX placeholder in
                    ' the template is replaced with it.
                    If My.Settings.extension = "" Then
                        currentString = "<html><body><p align=""center""><img src=""nbxohmlogo.jpg"""
                        currentString &= "></p><font face = ""tahoma""><b>Error:"
                        currentString &= " Please enter the basic settings first.</b></p></font></body></html>"
                    Else
                        currentString = webPages(PageCodes.PAGE_RECORDMESSAGE)
                        currentString = currentString.Replace("MSGMAILBOX", My.Settings.extension)
                    End If
                    Dim buffer() As Byte = System.Text.Encoding.UTF8.GetBytes(currentString)
                    response.AddHeader("cache-request-directive", "no-cache")
                    response.ContentLength64 = buffer.Length
                    Dim output As System.IO.Stream = response.OutputStream
                    output.Write(buffer, 0, buffer.Length)
                    output.Close()

                Case "ADDSONG"

                    currentString = webPages(PageCodes.PAGE_ADDSONG)
                    Dim buffer() As Byte = System.Text.Encoding.UTF8.GetBytes(currentString)
                    response.ContentLength64 = buffer.Length
                    Dim output As System.IO.Stream = response.OutputStream
                    output.Write(buffer, 0, buffer.Length)
                    output.Close()
                    ' Remembers that the next POST upload belongs in the music list.
                    AddSongOrMessage = True
                Case "ADDMESSAGE"
                    currentString = webPages(PageCodes.PAGE_ADDMESSAGE)
                    Dim buffer() As Byte = System.Text.Encoding.UTF8.GetBytes(currentString)
                    response.ContentLength64 = buffer.Length
                    Dim output As System.IO.Stream = response.OutputStream
                    output.Write(buffer, 0, buffer.Length)
                    output.Close()
                    ' Remembers that the next POST upload belongs in the message list.
                    AddSongOrMessage = False
                Case "REMSONG"

                    currentString = webPages(PageCodes.PAGE_REMSONG)
                    For Each song As String In musicList.Items
                        ' Each link puts the file name itself into the URL, and webController
                        ' joins "_" pieces back together, so names that contain "_" still match
                        ' when removed.
                        currentString &= "<br><a href=""CMD_REMSONG_" & song & """>" & song & "</a>" & vbCrLf
                    Next
                    currentString &= "</font></div></body></html>"
                    Dim buffer() As Byte = System.Text.Encoding.UTF8.GetBytes(currentString)
                    response.AddHeader("cache-request-directive", "no-cache")
                    response.ContentLength64 = buffer.Length
                    Dim output As System.IO.Stream = response.OutputStream
                    output.Write(buffer, 0, buffer.Length)
                    output.Close()
                Case "REMMESSAGE"

                    currentString = webPages(PageCodes.PAGE_REMMESSAGE)
                    For Each song As String In messageList.Items
                        currentString &= "<br><a href=""CMD_REMMESSAGE_" & song & """>" & song & "</a>" & vbCrLf
                    Next
                    currentString &= "</font></div></body></html>"
                    Dim buffer() As Byte = System.Text.Encoding.UTF8.GetBytes(currentString)
                    response.AddHeader("cache-request-directive", "no-cache")
                    response.ContentLength64 = buffer.Length
                    Dim output As System.IO.Stream = response.OutputStream
                    output.Write(buffer, 0, buffer.Length)
                    output.Close()
                Case "ORDERMUSIC"
                    ' Serves the order page with Move Up and Move Down links that carry each
                    ' item's current index, the same markup the UPSONG and DOWNSONG replies
                    ' produce.
                    Dim i As Integer = 0
                    currentString = webPages(PageCodes.PAGE_ORDERMUSIC)
                    For Each song As String In musicList.Items
                        currentString &= "<br>" & song & " <a href=""CMD_UPSONG_" & Trim(Str(i)) & """>Move Up</a> <a href=""CMD_DOWNSONG_" & Trim(Str(i)) & """>Move Down</a>" & vbCrLf
                        i += 1
                    Next
                    currentString &= "</font></body></html>"
                    Dim buffer() As Byte = System.Text.Encoding.UTF8.GetBytes(currentString)
                    response.AddHeader("cache-request-directive", "no-cache")
                    response.ContentLength64 = buffer.Length
                    Dim output As System.IO.Stream = response.OutputStream
                    output.Write(buffer, 0, buffer.Length)
                    output.Close()
                Case "ORDERMESSAGE"
                    Dim i As Integer = 0
                    currentString = webPages(PageCodes.PAGE_ORDERMESSAGE)
                    For Each song As String In messageList.Items
                        currentString &= "<br>" & song & " <a href=""CMD_UPMESSAGE_" & Trim(Str(i)) & """>Move Up</a> <a href=""CMD_DOWNMESSAGE_" & Trim(Str(i)) & """>Move Down</a>" & vbCrLf
                        i += 1
                    Next
                    currentString &= "</font></body></html>"
                    Dim buffer() As Byte = System.Text.Encoding.UTF8.GetBytes(currentString)
                    response.AddHeader("cache-request-directive", "no-cache")
                    response.ContentLength64 = buffer.Length
                    Dim output As System.IO.Stream = response.OutputStream
                    output.Write(buffer, 0, buffer.Length)
                    output.Close()
                Case "SCRIPTGEN"
                    If My.Settings.marketingSettings = "" Then
                        currentString = "<html><body><p align=""center""><img src=""nbxohmlogo.jpg"""
                        currentString &= "></p><font face = ""tahoma""><b>Error:"
                        currentString &= " Please set up your script settings first.</b><p>In the NBX ON hold marketing application, "
                        currentString &= "click on the File menu, and click 'Enter Script Settings'</p></font></body></html>"
                    Else
                        ' The script settings are one string with fields split by character 253.
                        ' Fields 0 to 11 fill the twelve placeholders in order, so the string must
                        ' hold at least twelve fields.
                        Dim fieldData() As String = My.Settings.marketingSettings.Split(Chr(253))
                        currentString = webPages(PageCodes.PAGE_SCRIPTGEN)
                        currentString = currentString.Replace("COMPANYURL", fieldData(0))
                        currentString = currentString.Replace("COMPANYADDRESS", fieldData(1))
                        currentString = currentString.Replace("COMPANYCITY", fieldData(2))
                        currentString = currentString.Replace("COMPANYNAME", fieldData(3))
                        currentString = currentString.Replace("NUMOFFICES", fieldData(4))
                        currentString = currentString.Replace("NUMSTAFF", fieldData(5))
                        currentString = currentString.Replace("YEARSTARTED", fieldData(6))
                        currentString = currentString.Replace("KNOWNFOR", fieldData(7))
                        currentString = currentString.Replace("FOUNDERNAME", fieldData(8))
                        currentString = currentString.Replace("BIZMODEL", fieldData(9))
                        currentString = currentString.Replace("BIZTYPE", fieldData(10))
                        currentString = currentString.Replace("SPECIALSERVICE", fieldData(11))
                    End If
                    Dim buffer() As Byte = System.Text.Encoding.UTF8.GetBytes(currentString)
                    response.AddHeader("cache-request-directive", "no-cache")
                    response.ContentLength64 = buffer.Length
                    Dim output As System.IO.Stream = response.OutputStream
                    output.Write(buffer, 0, buffer.Length)
                    output.Close()
                Case Else
                    DoError("There is something funny going on with a webclient at " & request.RemoteEndPoint.Address.ToString)
            End Select
        Else
            DoError("There is something funny going on with a webclient at " & request.RemoteEndPoint.Address.ToString)
        End If
    End Sub

    Private Sub sysTray_MouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles sysTray.MouseDoubleClick
        ' Toggling TopMost brings the restored window to the front without leaving it pinned above
        ' other windows.
        Me.Show()
        Me.TopMost = True
        Me.TopMost = False
    End Sub

    Private Sub EnterScriptSettingsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EnterScriptSettingsToolStripMenuItem.Click
        Dim theDialog As New ScriptSettingsDialog
        ' The message timer is paused while the modal dialog is open, and resumed only if music is
        ' playing, based on playStop.
        messageTimer.Stop()
        If theDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
            'Do the script update...
            WebBrowser1.Refresh()
        End If
        If Me.playStop = False Then
            messageTimer.Start()
        End If
    End Sub

    Private Sub RegisterToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RegisterToolStripMenuItem.Click
        ' After a successful registration, settings are saved and the program exits, so the next
        ' start checks the new license in Form1_Load.
        If RegisterDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
            My.Settings.Save()
            Application.Exit()
        End If
    End Sub

    Private Sub AboutToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutToolStripMenuItem.Click
        AboutBox.ShowDialog()
    End Sub

    Private Sub PictureBox1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox1.Click

    End Sub

    Private Sub ShowHelpToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ShowHelpToolStripMenuItem.Click
        ' The help page path reaches Form2 through its Tag before it is shown.
        Form2.Tag = Me.helpFile
        Form2.Show()
    End Sub

    Private Function AuthenticationSchemeForClient(ByVal request As System.Net.HttpListenerRequest) As System.Net.AuthenticationSchemes
        ' Every web request is accepted without credentials.
        Return AuthenticationSchemes.Anonymous
    End Function

    Private Sub RestoreToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RestoreToolStripMenuItem.Click
        Me.Show()
        Me.TopMost = True
        Me.TopMost = False
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Prints whatever page WebBrowser1 is showing.
        Me.WebBrowser1.Print()
    End Sub


#End Region


End Class
