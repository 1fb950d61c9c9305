Imports System.Globalization
Imports System.IO
Imports System.Net.Sockets
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' One IMAP connection to the stand-in. It answers in the NBX's dialect: a greeting ending in
''' "ready", tagged replies ending in "completed" (NO for a wrong password), "* N EXISTS" first
''' after SELECT, the .wav's size as "SIZE" "bytes" in FETCH BODY, and an EXPUNGE reply ending in
''' "messages".
''' </summary>
Public Class ImapSession
    Private client As TcpClient
    Private stream As NetworkStream
    Private box As Mailbox

    Public Sub New(ByVal theClient As TcpClient)
        client = theClient
    End Sub

    Public Sub Run()
        Try
            stream = client.GetStream()
            Dim reader As New StreamReader(stream, Encoding.ASCII)
            Send("* OK NBX IMAP4 service ready" & vbCrLf)
            Do
                Dim line As String = reader.ReadLine()
                If line Is Nothing Then Exit Do
                Dim goOn As Boolean
                SyncLock StateLock
                    goOn = Answer(line)
                End SyncLock
                If Not goOn Then Exit Do
            Loop
        Catch ex As IOException
        Finally
            client.Close()
        End Try
    End Sub

    Private Sub Send(ByVal text As String)
        Dim bytes() As Byte = Encoding.ASCII.GetBytes(text)
        stream.Write(bytes, 0, bytes.Length)
    End Sub

    ''' <summary>Answers one command line; False once the client has logged out.</summary>
    Private Function Answer(ByVal line As String) As Boolean
        Dim words() As String = line.Split(New Char() {" "c}, 3)
        Dim tag As String = words(0)
        Dim command As String = If(words.Length > 1, words(1).ToUpperInvariant, "")
        Dim rest As String = If(words.Length > 2, words(2), "")
        Dim byUid As Boolean = command = "UID"
        If byUid Then
            words = rest.Split(New Char() {" "c}, 2)
            command = words(0).ToUpperInvariant
            rest = If(words.Length > 1, words(1), "")
        End If
        Dim name As String = If(byUid, "UID " & command, command)

        If command = "LOGIN" Then
            Dim args As MatchCollection = Regex.Matches(rest, """((?:[^""\\]|\\.)*)""")
            If args.Count = 2 Then box = Mailbox.Login(Unquote(args(0)), Unquote(args(1)))
            Send(tag & If(box Is Nothing, " NO LOGIN failed", " OK LOGIN completed") & vbCrLf)
        ElseIf command = "LOGOUT" Then
            Send("* BYE NBX IMAP4 service closing" & vbCrLf & tag & " OK LOGOUT completed" & vbCrLf)
            Return False
        ElseIf box Is Nothing Then
            Send(tag & " NO " & name & " failed, not logged in" & vbCrLf)
        ElseIf command = "SELECT" Then
            box.Load()
            If box.IsReadOnly Then
                Send("* " & box.Messages.Count & " EXISTS" & vbCrLf & "* OK [READ-ONLY] access is readonly" & vbCrLf & tag & " OK [READ-ONLY] SELECT completed" & vbCrLf)
            Else
                Send("* " & box.Messages.Count & " EXISTS" & vbCrLf & tag & " OK [READ-WRITE] SELECT completed" & vbCrLf)
            End If
        ElseIf command = "FETCH" Then
            words = rest.Split(New Char() {" "c}, 2)
            Dim reply As New StringBuilder
            For Each index As Integer In Pick(words(0), byUid)
                reply.Append(FetchReply(index, words(1).ToUpperInvariant, byUid))
            Next
            Send(reply.ToString & tag & " OK " & name & " completed" & vbCrLf)
        ElseIf command = "SEARCH" Then
            Dim reply As New StringBuilder("* SEARCH")
            For index As Integer = 0 To box.Messages.Count - 1
                If Not box.Messages(index).Seen Then reply.Append(" " & If(byUid, box.Messages(index).Uid, index + 1))
            Next
            Send(reply.ToString & vbCrLf & tag & " OK " & name & " completed" & vbCrLf)
        ElseIf (command = "STORE" Or command = "EXPUNGE") And box.IsReadOnly Then
            Send(tag & " NO " & name & " failed, access is readonly" & vbCrLf)
        ElseIf command = "STORE" Then
            Send(StoreReply(rest, byUid) & tag & " OK " & name & " completed" & vbCrLf)
        ElseIf command = "EXPUNGE" Then
            Send(tag & " OK EXPUNGE completed, removed " & box.Expunge() & " messages" & vbCrLf)
        Else
            Send(tag & " BAD unknown command" & vbCrLf)
        End If
        Return True
    End Function

    Private Shared Function Unquote(ByVal quoted As Match) As String
        Return Regex.Replace(quoted.Groups(1).Value, "\\(.)", "$1")
    End Function

    ''' <summary>The indexes of the messages that a set such as 1:3,5 names, by number or by UID.</summary>
    Private Function Pick(ByVal messageSet As String, ByVal byUid As Boolean) As List(Of Integer)
        Dim picked As New List(Of Integer)
        For Each range As String In messageSet.Split(","c)
            Dim ends() As String = range.Split(":"c)
            Dim low As Integer = CInt(ends(0))
            Dim high As Integer = low
            If ends.Length > 1 Then high = If(ends(1) = "*", Integer.MaxValue, CInt(ends(1)))
            For index As Integer = 0 To box.Messages.Count - 1
                Dim key As Integer = If(byUid, box.Messages(index).Uid, index + 1)
                If key >= low And key <= high And Not picked.Contains(index) Then picked.Add(index)
            Next
        Next
        Return picked
    End Function

    Private Function FetchReply(ByVal index As Integer, ByVal item As String, ByVal byUid As Boolean) As String
        Dim message As VoiceMessage = box.Messages(index)
        Dim reply As String = "* " & (index + 1) & " FETCH (" & If(byUid Or item = "UID", "UID " & message.Uid & " ", "")
        Select Case item
            Case "UID"
                Return reply.TrimEnd & ")" & vbCrLf
            Case "BODY"
                Dim size As Long = New FileInfo(box.WavPath(message)).Length
                Return reply & "BODY ((""TEXT"" ""PLAIN"" (""CHARSET"" ""US-ASCII"") NIL NIL ""7BIT"" " & BodyText().Length & " 1)" & _
                    "(""AUDIO"" ""WAV"" (""NAME"" """ & message.FileName & """ ""SIZE"" """ & size & """) NIL NIL ""BASE64"" " & (size + 2) \ 3 * 4 & ") ""MIXED""))" & vbCrLf
            Case "BODY[]"
                Dim mime As String = MimeMessage(message)
                If Not box.IsReadOnly Then
                    message.Seen = True
                    box.Save()
                End If
                Return reply & "BODY[] {" & mime.Length & "}" & vbCrLf & mime & ")" & vbCrLf
            Case "ENVELOPE"
                Dim from As String = "((""NBX Voice Mail"" NIL ""voicemail"" ""nbx.local""))"
                Return reply & "ENVELOPE (""" & DeviceDate(message) & """ ""Voice Message"" " & from & " " & from & " " & from & _
                    " ((""Mailbox " & box.Number & """ NIL """ & box.Number & """ ""nbx.local"")) NIL NIL NIL ""<" & message.Uid & "." & box.Number & "@nbx.local>""))" & vbCrLf
            Case Else
                Return reply.TrimEnd & ")" & vbCrLf
        End Select
    End Function

    ''' <summary>Sets the flags of "SET +FLAGS (\Seen \Deleted)", "SET FLAGS ()" and the like.</summary>
    Private Function StoreReply(ByVal rest As String, ByVal byUid As Boolean) As String
        Dim words() As String = rest.Split(New Char() {" "c}, 3)
        Dim mode As String = words(1).ToUpperInvariant
        Dim flags As String = words(2).ToUpperInvariant
        Dim reply As New StringBuilder
        For Each index As Integer In Pick(words(0), byUid)
            Dim message As VoiceMessage = box.Messages(index)
            Dim value As Boolean = Not mode.StartsWith("-")
            If mode = "FLAGS" Then
                message.Seen = False
                message.Deleted = False
            End If
            If flags.Contains("\SEEN") Then message.Seen = value
            If flags.Contains("\DELETED") Then message.Deleted = value
            reply.Append("* " & (index + 1) & " FETCH (FLAGS (" & If(message.Seen, "\Seen", "") & If(message.Seen And message.Deleted, " ", "") & If(message.Deleted, "\Deleted", "") & "))" & vbCrLf)
        Next
        box.Save()
        Return reply.ToString
    End Function

    Private Function BodyText() As String
        Return "You have a voice message in mailbox " & box.Number & "."
    End Function

    ''' <summary>
    ''' The message as the NBX mails it: a text part, then the .wav in base64 under
    ''' Content-Disposition with its file name, in parts bounded by "Part" and the UID.
    ''' </summary>
    Private Function MimeMessage(ByVal message As VoiceMessage) As String
        Dim boundary As String = "Part" & message.Uid
        Dim wav As String = Convert.ToBase64String(File.ReadAllBytes(box.WavPath(message)), Base64FormattingOptions.InsertLineBreaks)
        Return "Date: " & DeviceDate(message) & vbCrLf & _
            "From: ""NBX Voice Mail"" <voicemail@nbx.local>" & vbCrLf & _
            "To: ""Mailbox " & box.Number & """ <" & box.Number & "@nbx.local>" & vbCrLf & _
            "Subject: Voice Message" & vbCrLf & _
            "MIME-Version: 1.0" & vbCrLf & _
            "Content-Type: multipart/mixed; boundary=""" & boundary & """" & vbCrLf & vbCrLf & _
            "--" & boundary & vbCrLf & _
            "Content-Type: text/plain; charset=us-ascii" & vbCrLf & _
            "Content-Transfer-Encoding: 7bit" & vbCrLf & _
            "Content-Disposition: inline" & vbCrLf & vbCrLf & _
            BodyText() & vbCrLf & _
            "--" & boundary & vbCrLf & _
            "Content-Type: audio/wav" & vbCrLf & _
            "Content-Transfer-Encoding: base64" & vbCrLf & _
            "Content-Disposition: attachment; filename=""" & message.FileName & """" & vbCrLf & vbCrLf & _
            wav & vbCrLf & _
            "--" & boundary & "--" & vbCrLf
    End Function

    ''' <summary>The time the message was left, on the device's clock, with its zone: "Tue, 3 Mar 2015 10:00:00 -0500".</summary>
    Private Function DeviceDate(ByVal message As VoiceMessage) As String
        Dim offset As TimeSpan = ZoneOffset()
        Dim local As DateTime = File.GetLastWriteTimeUtc(box.WavPath(message)).Add(offset)
        Return local.ToString("ddd, d MMM yyyy HH:mm:ss", CultureInfo.InvariantCulture) & " " & If(offset < TimeSpan.Zero, "-", "+") & offset.Duration.ToString("hhmm")
    End Function
End Class
