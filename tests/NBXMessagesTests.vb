Imports System.IO
Imports System.Text.RegularExpressions
Imports SollaRio

<TestFixture()> Public Class NBXMessagesTests
    Private WithEvents theNBX As NBX
    Private statuses As New List(Of NBX.NBXStatus)
    Private downloaded As New List(Of String)

    Private Sub theNBX_Status(ByVal status As NBX.NBXStatus, ByVal data As String) Handles theNBX.Status
        statuses.Add(status)
        ' The data of a DOWNLOADED status is the full path of the saved file, which the test reads
        ' back.
        If status = NBX.NBXStatus.MSGDOWNLOADED Then downloaded.Add(data)
    End Sub

    <SetUp()> Public Sub NewNBX()
        ' Only the address is given, because GetMessages takes the mailbox number and its password
        ' on each call.
        theNBX = New NBX(Device.Address)
        statuses.Clear()
        downloaded.Clear()
    End Sub

    <Test()> Public Sub GetMessagesDownloadsAndDeletesTheVoiceMessages()
        Dim first() As Byte = Device.Wav(3000, 1)
        Dim second() As Byte = Device.Wav(5000, 2)
        Dim box As String = Device.NewMailbox("2001", "1234", first, second)
        Dim store As String = Device.NewStore()

        Assert.AreEqual(NBX.NBXError.NBXERROR_OK, theNBX.GetMessages(2001, "1234", store, True))

        Assert.AreEqual(2, downloaded.Count)
        For i As Integer = 0 To 1
            ' After the store, the name is a capital letter, two lowercase letters, eight digits,
            ' a dash, the message's number and ".wav".
            StringAssert.IsMatch("^[A-Z][a-z]{2}\d{8}-" & (i + 1) & "\.wav$", downloaded(i).Substring(store.Length))
            CollectionAssert.AreEqual(If(i = 0, first, second), File.ReadAllBytes(downloaded(i)))
        Next
        ' Runs of the same status are collapsed, so repeated DOWNLOADING reports during one file
        ' count once in the order check.
        Dim order As New List(Of NBX.NBXStatus)
        For Each status As NBX.NBXStatus In statuses
            If order.Count = 0 OrElse order(order.Count - 1) <> status Then order.Add(status)
        Next
        CollectionAssert.AreEqual(New NBX.NBXStatus() {NBX.NBXStatus.MSGAMOUNT, _
            NBX.NBXStatus.MSGNEWMESSAGE, NBX.NBXStatus.MSGDOWNLOADING, NBX.NBXStatus.MSGDOWNLOADED, _
            NBX.NBXStatus.MSGNEWMESSAGE, NBX.NBXStatus.MSGDOWNLOADING, NBX.NBXStatus.MSGDOWNLOADED, _
            NBX.NBXStatus.MSGALLDELETED}, order)
        ' A destructive fetch leaves no .wav file in the mailbox folder.
        Assert.IsEmpty(Directory.GetFiles(box, "*.wav"))
    End Sub

    <Test()> Public Sub GetMessagesKeepsTheMessagesWhenNotDestructive()
        Dim box As String = Device.NewMailbox("2002", "1234", Device.Wav(1000))
        Assert.AreEqual(NBX.NBXError.NBXERROR_OK, theNBX.GetMessages(2002, "1234", Device.NewStore(), False))
        Assert.AreEqual(1, downloaded.Count)
        Assert.AreEqual(1, Directory.GetFiles(box, "*.wav").Length)
    End Sub

    <Test()> Public Sub EmptyMailboxSaysSo()
        ' With no messages given, only the folder and its password file are made.
        Device.NewMailbox("2003", "1234")
        Assert.AreEqual(NBX.NBXError.NBXERROR_OK, theNBX.GetMessages(2003, "1234", Device.NewStore(), True))
        CollectionAssert.Contains(statuses, NBX.NBXStatus.MSGMAILBOXEMPTY)
        Assert.IsEmpty(downloaded)
    End Sub

    <Test()> Public Sub WrongPasswordAndDeadAddressAreReported()
        Device.NewMailbox("2004", "1234", Device.Wav(1000))
        ' A wrong password and a dead address are told apart here, as BADCREDENTIALS and
        ' NOCONNECT.
        Assert.AreEqual(NBX.NBXError.NBXERROR_BADCREDENTIALS, theNBX.GetMessages(2004, "9999", Device.NewStore(), True))
        theNBX = New NBX(Device.DeadAddress)
        Assert.AreEqual(NBX.NBXError.NBXERROR_NOCONNECT, theNBX.GetMessages(2004, "1234", Device.NewStore(), True))
    End Sub
End Class
