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
''' address.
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
        Dim form As New WindowsApplication1.Form1
        form.Show()
        Application.DoEvents()
        SetPrivate(form, "theNBX", New SollaRio.NBX(form.NBXAddressTextBox.Text, "", ""))
        Return form
    End Function
End Module
