Imports WindowsApplication1

<TestFixture()> Public Class StartTests

    <Test()> Public Sub StartRefusesTheLicenceAndDisablesTheTabs()
        ' An empty key and any other key are both refused, with different status texts. In both
        ' cases the tabs and the script settings menu stay disabled.
        For Each key As String In New String() {"", "ANY-KEY-1234"}
            WindowsApplication1.My.MySettings.Default.license = key
            Using form As New Form1
                form.Show()
                ' DoEvents lets the load handler finish before the checks run.
                Application.DoEvents()
                Assert.IsFalse(form.TabControl1.Enabled)
                Assert.IsFalse(form.EnterScriptSettingsToolStripMenuItem.Enabled)
                If key = "" Then
                    Assert.AreEqual("Unregistered. Please contact your dealer for a trial.", form.StatusTextBox.Text)
                Else
                    Assert.AreEqual("Your Trial is over. To purchase, call your dealer.", form.StatusTextBox.Text)
                End If
            End Using
        Next
    End Sub

    <Test()> Public Sub ValueTypedInTheSettingsTabIsSaved()
        Using form As New Form1
            form.Show()
            ' The text boxes write through to the default settings, so saving and reloading right
            ' after typing gives back the typed values.
            form.NBXAddressTextBox.Text = "127.0.0.9"
            form.MailboxNumberTextBox.Text = "1234"
            WindowsApplication1.My.MySettings.Default.Save()
            WindowsApplication1.My.MySettings.Default.Reload()
            Assert.AreEqual("127.0.0.9", WindowsApplication1.My.MySettings.Default.nbxIp)
            Assert.AreEqual("1234", WindowsApplication1.My.MySettings.Default.extension)
        End Using
    End Sub

    <Test()> Public Sub SaveKeepsTheDefaultsThatNoRunAssigned()
        Dim settings As New WindowsApplication1.My.MySettings
        settings.Playlist = "a.wav;"
        settings.Save()
        ' Finds the newest user.config under local application data, which is the file the save
        ' above wrote. Deleting it means the next save starts with no stored file.
        Dim written As IO.FileInfo = (From file In New IO.DirectoryInfo(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)).GetFiles("user.config", IO.SearchOption.AllDirectories) Order By file.LastWriteTimeUtc Descending).First
        written.Delete()
        settings = New WindowsApplication1.My.MySettings
        settings.Playlist = "a.wav;"
        settings.Save()
        settings = New WindowsApplication1.My.MySettings
        ' A new settings object that only had its playlist assigned and saved still reads the
        ' default store folder and an interval of 30.
        Assert.AreEqual("C:\NBXOHM\", settings.messageStore)
        Assert.AreEqual(30, settings.messageInterval)
    End Sub

    <Test()> Public Sub ScriptSettingsRoundTrip()
        ' The script settings are twelve fields joined by character 253. The fourth field is the
        ' company name the dialog shows, and the last is the special service.
        Dim stored As String = String.Join(Chr(253), New String() {"www.example.com", "1 Main St", "Springfield", "Acme", "3", "40", "1990", "service", "Ann Lee", "retail", "hardware", "delivery"})
        WindowsApplication1.My.MySettings.Default.marketingSettings = stored
        Using dialog As New ScriptSettingsDialog
            dialog.Show()
            Assert.AreEqual("Acme", dialog.CompanyNameTextBox.Text)
            Assert.AreEqual("delivery", dialog.SpecialServiceTextBox.Text)
            dialog.CompanyNameTextBox.Text = "Acme Tools"
            ' Cancel leaves the stored setting unchanged, even though a box was edited.
            CallPrivate(dialog, "Cancel_Button_Click", dialog.Cancel_Button, EventArgs.Empty)
            Assert.AreEqual(stored, WindowsApplication1.My.MySettings.Default.marketingSettings)
        End Using
        Using dialog As New ScriptSettingsDialog
            dialog.Show()
            dialog.CompanyNameTextBox.Text = "Acme Tools"
            CallPrivate(dialog, "OK_Button_Click", dialog.OK_Button, EventArgs.Empty)
            Assert.AreEqual(DialogResult.OK, dialog.DialogResult)
            ' OK rebuilds the joined string from the boxes, so only the company field differs from
            ' before.
            Assert.AreEqual(stored.Replace("Acme", "Acme Tools"), WindowsApplication1.My.MySettings.Default.marketingSettings)
        End Using
    End Sub

    <Test()> Public Sub RegisterDialogStoresTheKey()
        Using dialog As New RegisterDialog
            dialog.Show()
            dialog.KeyTextBox.Text = "KEY-42"
            ' OK writes the typed key into the licence setting and sets DialogResult to OK.
            CallPrivate(dialog, "OK_Button_Click", dialog.OK_Button, EventArgs.Empty)
            Assert.AreEqual(DialogResult.OK, dialog.DialogResult)
            Assert.AreEqual("KEY-42", WindowsApplication1.My.MySettings.Default.license)
        End Using
    End Sub
End Class
