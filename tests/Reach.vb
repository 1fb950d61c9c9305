Imports System.Reflection

''' <summary>
''' Reaches Form1's private handlers and fields as the program itself calls them, and pumps the
''' message loop while a test waits.
''' </summary>
Module Reach
    Private Const Members As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public

    Function CallPrivate(ByVal target As Object, ByVal name As String, ByVal ParamArray args() As Object) As Object
        Return target.GetType().GetMethod(name, Members).Invoke(target, args)
    End Function

    Function GetPrivate(ByVal target As Object, ByVal name As String) As Object
        Dim p As PropertyInfo = target.GetType().GetProperty(name, Members)
        If p IsNot Nothing Then Return p.GetValue(target, Nothing)
        Return target.GetType().GetField(name, Members).GetValue(target)
    End Function

    Sub SetPrivate(ByVal target As Object, ByVal name As String, ByVal value As Object)
        Dim p As PropertyInfo = target.GetType().GetProperty(name, Members)
        If p IsNot Nothing Then
            p.SetValue(target, value, Nothing)
        Else
            target.GetType().GetField(name, Members).SetValue(target, value)
        End If
    End Sub

    ''' <summary>
    ''' Answers the next modal dialog (a file dialog or an InputBox) with this text in its editable
    ''' field and its Open or OK button, from a timer of the message loop that the dialog runs.
    ''' </summary>
    Sub AnswerNextDialog(ByVal answer As String)
        Dim timer As New Timer With {.Interval = 200}
        AddHandler timer.Tick, Sub()
                                   Dim dialog As Form = Nothing
                                   For Each open As Form In Application.OpenForms
                                       If open.Modal And open.Visible Then dialog = open
                                   Next
                                   If dialog Is Nothing Then Return
                                   timer.Stop()
                                   Dim entry As Control = Find(dialog, Function(c) TypeOf c Is TextBox OrElse (c.GetType Is GetType(ComboBox) AndAlso CType(c, ComboBox).DropDownStyle = ComboBoxStyle.DropDown))
                                   entry.Text = answer
                                   CType(Find(dialog, Function(c) TypeOf c Is Button AndAlso (c.Text.Replace("&", "") = "Open" Or c.Text = "OK")), Button).PerformClick()
                               End Sub
        timer.Start()
    End Sub

    Private Function Find(ByVal parent As Control, ByVal wanted As Func(Of Control, Boolean)) As Control
        For Each child As Control In parent.Controls
            If child.Visible And wanted(child) Then Return child
            Dim inside As Control = Find(child, wanted)
            If inside IsNot Nothing Then Return inside
        Next
        Return Nothing
    End Function

    ''' <summary>Pumps the message loop until the condition holds or the seconds run out.</summary>
    Function PumpUntil(ByVal condition As Func(Of Boolean), ByVal seconds As Double) As Boolean
        Dim deadline As Date = Now.AddSeconds(seconds)
        Do Until condition()
            If Now > deadline Then Return False
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        Return True
    End Function
End Module

''' <summary>
''' Opens the program's window as it starts (the licence refuses it), then sets up what the
''' licensed part of Form1_Load sets up that a test needs: the NBX object for the Settings tab's
''' address, the message interval from the settings, and the tabs and the script settings menu
''' enabled, which only the refusal disables.
''' </summary>
Module Program
    Function OpenForm1(ByVal store As String, Optional ByVal mailbox As String = "", Optional ByVal password As String = "") As WindowsApplication1.Form1
        Dim settings As WindowsApplication1.My.MySettings = WindowsApplication1.My.MySettings.Default
        settings.license = ""
        settings.messageStore = store
        settings.nbxIp = Device.Address
        settings.extension = mailbox
        settings.password = password
        settings.Playlist = ""
        settings.msgList = ""
        settings.musicShuffle = False
        settings.messageShuffle = False
        settings.messageInterval = 30
        Dim form As New WindowsApplication1.Form1
        form.Show()
        Application.DoEvents()
        SetPrivate(form, "theNBX", New SollaRio.NBX(form.NBXAddressTextBox.Text, "", ""))
        form.messageTimer.Interval = settings.messageInterval * 1000
        form.TabControl1.Enabled = True
        form.EnterScriptSettingsToolStripMenuItem.Enabled = True
        Return form
    End Function
End Module
