' Keeps a local cache of one IMAP account's inbox, syncs it with the server over a Telnet
' connection, and saves it to a per-user file with DataContractSerializer. The constructor loads
' the cache file and then runs a first sync. If polling is on, a timer reruns the sync. Each sync
' runs CheckMessages on a background thread, which does these steps in order: flush queued
' deletes, log in, select INBOX, reconcile read flags, fetch new UIDs, and drop cached messages
' the server no longer has. The mystatus property is the shared flag callers wait on. BUSY means a
' sync is running, and the sync thread puts it back to READY or leaves it at ERROR. Dispose waits
' briefly for READY, logs out and saves the cache.
Option Explicit On
Option Infer Off
Imports System.Text.RegularExpressions
Imports System.Timers
Imports System.Text
Imports System.Runtime.Serialization


Public Class IMAPMailBox
    Implements IDisposable
    'STRUCTURES

    <Serializable()> Public Class message
        ''' <summary>
        ''' The fields are Friend so the mailbox code fills them directly. Only Read has a public
        ''' setter.
        ''' </summary>
        Friend m_date As Date
        Friend m_subject As String
        Friend m_from As String
        Friend m_to As String
        Friend m_body As String
        ''' <summary>
        ''' Set only by the Read setter, even when the value does not change. SyncUnread reads it to
        ''' decide whether the local or the server read flag wins, then clears it.
        ''' </summary>
        Friend m_changed As Boolean
        Friend m_attachments As New List(Of attachment)
        ''' <summary>
        ''' Holds the server UID. It is the key for lookups, events, deletes and GetMessage.
        ''' </summary>
        Friend uniqueID As Integer
        ''' <summary>
        ''' Sync code writes this field directly rather than through Read, so changes coming from
        ''' the server do not set m_changed.
        ''' </summary>
        Friend hasbeenRead As Boolean
        Public Property Read() As Boolean
            Get
                Return hasbeenRead
            End Get
            Set(ByVal value As Boolean)
                hasbeenRead = value
                m_changed = True
            End Set
        End Property
        ''' <summary>
        ''' Returns the live list, so a caller's edits change the cached message that SaveMessages
        ''' later writes.
        ''' </summary>
        Public ReadOnly Property Attachments() As List(Of attachment)
            Get
                Return m_attachments
            End Get
        End Property
        Public ReadOnly Property Subject() As String
            Get
                Return m_subject
            End Get
        End Property
        Public ReadOnly Property From() As String
            Get
                Return m_from
            End Get
        End Property
        Public ReadOnly Property MsgTo() As String
            Get
                Return m_to
            End Get
        End Property
        Public ReadOnly Property Body() As String
            Get
                Return m_body
            End Get
        End Property
        Public ReadOnly Property ID() As Integer
            Get
                Return uniqueID
            End Get
        End Property
        Public ReadOnly Property TimeStamp() As Date
            Get
                Return m_date
            End Get
        End Property
    End Class

    <Serializable()> Public Structure attachment
        ''' <summary>
        ''' Taken from the part's name="..." parameter. It is empty when the part has none.
        ''' </summary>
        Public name As String
        Public data As Byte()
    End Structure

    'ENUMS
    Public Enum IMAPERROR
        IMAP_ERROR_OK
        IMAP_ERROR_BADCRDENTIALS
        IMAP_ERROR_CANTCONNECT
        IMAP_ERROR_BADMSG
        IMAP_ERROR_PANIC
        IMAP_ERROR_INPROGRESS
        IMAP_ERROR_DISPOSED
        IMAP_ERROR_MAILBOXREADONLY
        IMAP_ERROR_MAXWRITEFAILS
    End Enum
    Public Enum IMAPSTATUS
        IMAP_STATUS_BUSY
        IMAP_STATUS_ERROR
        IMAP_STATUS_READY
        IMAP_STATUS_DISPOSED
    End Enum

    ''' <summary>
    ''' In seconds. The constructor multiplies it by 1000 for the timer interval.
    ''' </summary>
    Private Const DEFAULTPOLLFREQUENCY As Integer = 45
    ''' <summary>
    ''' Counts consecutive read-only SELECT replies. A writable select resets the count. Reaching
    ''' exactly this value disposes the mailbox.
    ''' </summary>
    Private Const MAXWRITEFAILS As Integer = 25
    'CLASS VARIABLES
    Private WithEvents CheckForNew As System.Timers.Timer
    ''' <summary>
    ''' Built from the prefix and the untrimmed username plus ".JMB". It is a relative path, so it
    ''' resolves against the process's current directory.
    ''' </summary>
    Private FQFN As String
    Private m_username As String
    Private m_password As String
    ''' <summary>
    ''' Also decides whether DeleteMessage queues the UID or deletes it at once.
    ''' </summary>
    Private polling As Boolean
    Private ServerAddress As String
    Private Port As String
    Private m_status As IMAPSTATUS
    Private theLastError As IMAPERROR
    Private messages As New List(Of message)
    ''' <summary>
    ''' Replaced by a new connection on every sync and every Delete call.
    ''' </summary>
    Private WithEvents LowlevelConnection As Telnet
    Private isDisposed As Boolean = False
    ''' <summary>
    ''' UIDs waiting for the next CheckMessages. GetAllIDs hides them from callers while they wait.
    ''' </summary>
    Private messagesToDelete As New List(Of Integer)
    Private messagesToMarkAsRead As New List(Of Integer)
    ''' <summary>
    ''' The most recently started sync thread. Dispose compares it with the current thread.
    ''' </summary>
    Private CheckMessagesThread As Threading.Thread
    ''' <summary>
    ''' When True, the next writable sync rewrites the server's flags from the unread list. It
    ''' starts True, so the first writable sync pushes flags.
    ''' </summary>
    Private updateRead As Boolean = True
    Private writeFailCounter As Integer = 0

    'CONSTRUCTORS
    Public Sub New(ByVal theUsername As String, ByVal thePassword As String, ByVal theServerAddress As String, Optional ByVal theport As String = "143", Optional ByVal PollForMessages As Boolean = False, Optional ByVal uniqueAppPrefix As String = "MBID", Optional ByVal frequency As Integer = DEFAULTPOLLFREQUENCY)
        ' BUSY while the cache loads. It is set to READY before UpdateMessages because
        ' CheckMessages does nothing unless it finds READY.
        mystatus = IMAPSTATUS.IMAP_STATUS_BUSY
        ServerAddress = theServerAddress
        Port = theport
        polling = PollForMessages
        m_username = theUsername.Trim
        m_password = thePassword.Trim
        FQFN = uniqueAppPrefix & theUsername & ".JMB"
        LoadMessages()
        mystatus = IMAPSTATUS.IMAP_STATUS_READY
        ' Returns once the sync thread has moved status away from READY, not when the sync has
        ' finished.
        UpdateMessages()
        If polling Then
            CheckForNew = New System.Timers.Timer
            ' For example, the default 45 gives an interval of 45000 ms.
            CheckForNew.Interval = frequency * 1000
            CheckForNew.Start()
        End If
    End Sub

    'DESTRUCTORS
    Public Sub Dispose() Implements IDisposable.Dispose
        If Not isDisposed Then
            ' Set first so the timer handler and GetMessageByID stop starting or scanning work.
            isDisposed = True
            Dim timer As Integer = 0
            ' Sleeps at most seven times, 200 ms each, up to 1400 ms in total. After that it
            ' proceeds even if a sync is still BUSY.
            Do While Not mystatus = IMAPSTATUS.IMAP_STATUS_READY
                Threading.Thread.Sleep(200)
                timer += 200
                If timer = 1400 Then Exit Do
            Loop
            mystatus = IMAPSTATUS.IMAP_STATUS_DISPOSED
            ' A sync thread other than the caller is aborted here. When Dispose runs on the sync
            ' thread itself, the abort is left to the last step.
            If CheckMessagesThread IsNot Threading.Thread.CurrentThread Then CheckMessagesThread.Abort()
            If LowlevelConnection.isConnected() Then
                LowlevelConnection.WaitForAll(750)
                LowlevelConnection.Send("? LOGOUT")
            End If
            If Not IsNothing(CheckForNew) Then CheckForNew.Dispose()
            ' Must run before messages is set to Nothing, because it serialises that list.
            SaveMessages()
            messagesToDelete = Nothing
            messages = Nothing
            CheckForNew = Nothing
            ' Called from the check itself, the check ends here, once all is torn down.
            If CheckMessagesThread Is Threading.Thread.CurrentThread Then CheckMessagesThread.Abort()
        End If
    End Sub

    'LOCAL STORE READ/WRITE
    Private Sub LoadMessages()
        ' With no file, messages stays the empty list from its field initializer.
        If My.Computer.FileSystem.FileExists(FQFN) Then
            Dim fstream As New IO.FileStream(FQFN, IO.FileMode.Open)
            Try
                Dim tempread As New DataContractSerializer(GetType(List(Of message)))
                messages = DirectCast(tempread.ReadObject(fstream), List(Of message))
                fstream.close()
            Catch
                fstream.close()
                messages.Clear()
                My.Computer.FileSystem.DeleteFile(FQFN)
            End Try
        End If
    End Sub
    Private Sub SaveMessages()
        ' FileMode.Create truncates an existing file, so the file always holds exactly the current
        ' list.
        Dim wfstream As New IO.FileStream(FQFN, IO.FileMode.Create)
        Dim tempwriter As New DataContractSerializer(GetType(List(Of message)))
        tempwriter.WriteObject(wfstream, messages)
        wfstream.Close()
    End Sub

    'LOCAL SUBS
    Private Sub CheckForNew_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles CheckForNew.Elapsed
        If Not isDisposed Then UpdateMessages()
    End Sub
    ''' <summary>
    ''' Starts CheckMessages on a background thread, then spins in 100 ms steps until that thread
    ''' sets BUSY. If status is not READY, it does not wait at all.
    ''' </summary>
    Private Sub UpdateMessages()
        CheckMessagesThread = New Threading.Thread(AddressOf CheckMessages)
        CheckMessagesThread.IsBackground = True
        CheckMessagesThread.Start()
        Do While mystatus = IMAPSTATUS.IMAP_STATUS_READY
            Threading.Thread.Sleep(100)
        Loop
    End Sub
    ''' <summary>
    ''' A linear scan that returns the list index, not the UID. It returns -1 when the UID is absent
    ''' or when Dispose starts mid-scan.
    ''' </summary>
    Private Function GetMessageByID(ByVal theId As Integer) As Integer
        If isDisposed Then Return -1
        For i As Integer = 0 To messages.Count - 1
            If messages.Item(i).uniqueID = theId Then Return i
            If isDisposed Then Return -1
        Next
        Return -1
    End Function
    ''' <summary>
    ''' Strips CR and LF, then escapes backslashes before quotes so the added backslashes are not
    ''' doubled. For example, a"b\c becomes "a\"b\\c".
    ''' </summary>
    Private Shared Function QuoteImapString(ByVal value As String) As String
        Return """" & value.Replace(vbCr, "").Replace(vbLf, "").Replace("\", "\\").Replace("""", "\""") & """"
    End Function
    ''' <summary>
    ''' unreadMsgs arrives as the server's unread UID list and is edited into the flag set
    ''' CheckMessages later writes back. For a message changed locally, the local flag wins and the
    ''' list is adjusted. Otherwise the server wins, and MessageRead fires when the server reports
    ''' as read a message that was unread locally.
    ''' </summary>
    Private Sub SyncUnread(ByRef unreadMsgs As List(Of Integer))
        For i As Integer = 0 To messages.Count - 1
            Dim thismessage As message = messages.Item(i)
            If thismessage.m_changed Then
                thismessage.m_changed = False
                If (Not thismessage.Read) And (Not unreadMsgs.Contains(thismessage.uniqueID)) Then 'message is marked unread here but the server doesnt know
                    unreadMsgs.Add(thismessage.uniqueID)
                ElseIf thismessage.Read AndAlso unreadMsgs.Contains(thismessage.uniqueID) Then 'message is marked read but server says unread
                    unreadMsgs.Remove(thismessage.uniqueID)
                End If
            Else 'message is not marked changed
                If unreadMsgs.Contains(thismessage.uniqueID) Then 'server says the message is unread
                    thismessage.hasbeenRead = False
                Else
                    If Not thismessage.Read Then RaiseEvent MessageRead(thismessage.uniqueID)
                    thismessage.hasbeenRead = True
                End If
            End If
            messages(i) = thismessage
        Next
    End Sub
    ''' <summary>
    ''' Fills m_body and m_attachments from a BODY[] response.
    ''' </summary>
    Private Sub FillBody(ByRef Msg As message, ByVal theData As String)
        Dim boundary As New Regex("boundary=""(.*?)""")
        If boundary.Matches(theData).Count = 0 Then
            ' A single-part message has no boundary: its body is the text after its headers,
            ' within the IMAP literal {size} that holds the message.
            Dim literal As Match = Regex.Match(theData, "\{(\d+)\}" & vbCrLf)
            ' The {size} count selects the literal's text. For example, "{120}" followed by CRLF
            ' takes the next 120 characters.
            Dim whole As String = theData.Substring(literal.Index + literal.Length, CInt(literal.Groups(1).Value))
            ' Adding 4 skips the CRLF CRLF that ends the headers.
            Msg.m_body = whole.Substring(whole.IndexOf(vbCrLf & vbCrLf) + 4)
            Return
        End If
        ' Uses the last boundary= found, so the innermost boundary of a nested multipart is used.
        ' For boundary abc the pattern is "--abc(?!--)", which keeps the closing "--abc--" out of
        ' the split.
        Dim theBoundary As String = "--" & Regex.Escape(boundary.Matches(theData).Item(boundary.Matches(theData).Count - 1).Groups(1).Value) & "(?!--)"
        Dim allparts As String() = Regex.Split(theData, theBoundary)
        ' Cuts the last part at the closing "--abc--" delimiter, dropping any epilogue after it.
        allparts(allparts.GetUpperBound(0)) = Regex.Split(allparts(allparts.GetUpperBound(0)), theBoundary.Replace("(?!--)", "--"))(0)
        Dim parentbody As String
        Dim loopcount As Integer = 0
        Msg.m_body = ""
        ' Starts at 1 because element 0 is the text before the first delimiter.
        For loopcount = 1 To allparts.GetUpperBound(0)
            Dim Content_Type As String = Regex.Match(allparts(loopcount), "Content-Type:(.*?);").Groups(1).Value.Trim
            Dim Content_Name As String = Regex.Match(allparts(loopcount), "name=""(.*?)""").Groups(1).Value.Trim
            Dim Content_encoding As String = Regex.Match(allparts(loopcount), "Content-Transfer-Encoding:(.*)").Groups(1).Value.Trim
            Dim Content_disp As String = Regex.Match(allparts(loopcount), "Content-Disposition:(.*);?").Groups(1).Value.Trim
            ' For the part CRLF "H: v" CRLF CRLF "ABC" CRLF, begin is 10 and end is 12, so the
            ' body is "ABC", without its trailing CRLF.
            Dim begin_body As Integer = allparts(loopcount).IndexOf(vbCrLf & vbCrLf) + 4
            Dim end_body As Integer = allparts(loopcount).LastIndexOf(vbCrLf) - 1
            parentbody = allparts(loopcount).Substring(begin_body, (end_body - begin_body) + 1)

            ' Only a disposition that reads exactly "inline" goes to the body. Every other part,
            ' including one with no Content-Disposition header, becomes an attachment.
            Select Case Content_disp
                Case "inline"
                    Msg.m_body &= parentbody
                Case Else
                    ' base64 parts are decoded. Any other encoding keeps the raw part text as
                    ' ASCII bytes.
                    Select Case Content_encoding
                        Case Is = "base64"
                            Dim theAtt As New attachment
                            theAtt.name = Content_Name
                            theAtt.data = Convert.FromBase64String(parentbody)
                            Msg.m_attachments.Add(theAtt)
                        Case Is = "7bit"
                            Dim theAtt As New attachment
                            theAtt.name = Content_Name
                            theAtt.data = Encoding.ASCII.GetBytes(parentbody)
                            Msg.m_attachments.Add(theAtt)
                        Case Else
                            Dim theAtt As New attachment
                            theAtt.name = Content_Name
                            theAtt.data = Encoding.ASCII.GetBytes(parentbody)
                            Msg.m_attachments.Add(theAtt)
                    End Select
            End Select
        Next
    End Sub
    ''' <summary>
    ''' Opens its own connection and logs in. It restores the previous status on success or when the
    ''' mailbox is read-only, and leaves ERROR otherwise.
    ''' </summary>
    Private Function Delete(ByRef msgs As List(Of Integer)) As IMAPERROR
        Dim prevstate As IMAPSTATUS = mystatus
        Dim AtLeastOneDeleted As Boolean = False
        mystatus = IMAPSTATUS.IMAP_STATUS_BUSY
        LowlevelConnection = New Telnet(ServerAddress, Port, False)
        If Not LowlevelConnection.isConnected() Then
            theLastError = IMAPERROR.IMAP_ERROR_CANTCONNECT
            mystatus = IMAPSTATUS.IMAP_STATUS_ERROR
        Else
            LowlevelConnection.Send("ready" & vbCrLf, "? LOGIN " & QuoteImapString(m_username) & " " & QuoteImapString(m_password))
            ' A False result from the SELECT send is reported as bad credentials.
            If Not LowlevelConnection.Send("completed" & vbCrLf, "? Select INBOX") Then
                LowlevelConnection.Send("? LOGOUT")
                theLastError = IMAPERROR.IMAP_ERROR_BADCRDENTIALS
                mystatus = IMAPSTATUS.IMAP_STATUS_ERROR
            Else
                LowlevelConnection.WaitFor("completed" & vbCrLf)
                Dim theResponse As String = LowlevelConnection.GetLastResponse
                If theResponse = "" Then
                    LowlevelConnection.Send("? LOGOUT")
                    theLastError = IMAPERROR.IMAP_ERROR_PANIC
                    mystatus = IMAPSTATUS.IMAP_STATUS_ERROR
                ElseIf theResponse.ToLower.Contains("access is readonly") Then
                    LowlevelConnection.Send("? LOGOUT")
                    writeFailCounter += 1
                    ' A read-only select at the 25th consecutive failure disposes the mailbox and
                    ' returns without restoring status.
                    If writeFailCounter = MAXWRITEFAILS Then
                        theLastError = IMAPERROR.IMAP_ERROR_MAXWRITEFAILS
                        RaiseEvent ErrorEvent(IMAPERROR.IMAP_ERROR_MAXWRITEFAILS)
                        Me.Dispose()
                        Return IMAPERROR.IMAP_ERROR_MAXWRITEFAILS
                    End If
                    ' Keeps the list as the delete queue for the next CheckMessages and returns
                    ' OK, even though nothing was removed.
                    messagesToDelete = msgs
                    theLastError = IMAPERROR.IMAP_ERROR_MAILBOXREADONLY
                    RaiseEvent ErrorEvent(IMAPERROR.IMAP_ERROR_MAILBOXREADONLY)
                    mystatus = prevstate
                    Return IMAPERROR.IMAP_ERROR_OK
                Else
                    writeFailCounter = 0
                    ' Iterates over a copy because msgs is cleared afterwards. UIDs not in the
                    ' cache are skipped and never sent.
                    For Each thisMsg As Integer In msgs.ToArray
                        Dim msgid As Integer = GetMessageByID(thisMsg)
                        If Not msgid = -1 Then
                            ' Each UID is flagged Deleted and Seen, and its cached copy is removed
                            ' at once, before EXPUNGE runs.
                            LowlevelConnection.Send("? UID STORE " & thisMsg & ":" & thisMsg & " FLAGS (\Deleted \Seen)")
                            LowlevelConnection.WaitFor(vbCrLf)
                            messages.RemoveAt(msgid)
                            AtLeastOneDeleted = True
                        End If
                    Next
                    If AtLeastOneDeleted Then
                        LowlevelConnection.Send("? EXPUNGE")
                        LowlevelConnection.WaitFor("messages" & vbCrLf)
                        ' Forces the next sync to rewrite the read flags on the server.
                        updateRead = True
                    End If
                    LowlevelConnection.Send("? LOGOUT")
                    theLastError = IMAPERROR.IMAP_ERROR_OK
                    ' When called with messagesToDelete, this empties the shared queue.
                    msgs.Clear()
                    mystatus = prevstate
                End If
            End If
        End If
        Return theLastError
    End Function
    Private Sub CheckMessages()
        Dim idx As Integer
        Dim foundmessages As Integer
        Dim showedReadOnlyWarning As Boolean = False
        ' The minimum and maximum start at the opposite extremes, so the first fetched UID sets
        ' both. Together they bound the bulk flag STORE.
        Dim lowestfetch As Integer = Int32.MaxValue
        Dim hightestfetch As Integer = Int32.MinValue
        If Not mystatus = IMAPSTATUS.IMAP_STATUS_READY Then Exit Sub
        ' Setting BUSY releases the wait in UpdateMessages.
        mystatus = IMAPSTATUS.IMAP_STATUS_BUSY
        If messagesToDelete.Count > 0 Then
            ' Delete runs on this thread over its own connection and restores BUSY when it
            ' returns.
            Delete(messagesToDelete)
        End If
        LowlevelConnection = New Telnet(ServerAddress, Port, False)
        If Not LowlevelConnection.isConnected() Then
            mystatus = IMAPSTATUS.IMAP_STATUS_ERROR
            theLastError = IMAPERROR.IMAP_ERROR_CANTCONNECT
            RaiseEvent ErrorEvent(IMAPERROR.IMAP_ERROR_CANTCONNECT)
            ' A connection, login or panic failure during SELECT disposes the mailbox, which ends
            ' polling for good.
            Me.Dispose()
            Exit Sub
        End If
        LowlevelConnection.Send("ready" & vbCrLf, "? LOGIN " & QuoteImapString(m_username) & " " & QuoteImapString(m_password))
        If Not LowlevelConnection.Send("completed" & vbCrLf, "? Select INBOX") Then
            mystatus = IMAPSTATUS.IMAP_STATUS_ERROR
            theLastError = IMAPERROR.IMAP_ERROR_BADCRDENTIALS
            RaiseEvent ErrorEvent(IMAPERROR.IMAP_ERROR_BADCRDENTIALS)
            LowlevelConnection.Send("? LOGOUT")
            Me.Dispose()
            Exit Sub
        End If
        LowlevelConnection.WaitFor("completed" & vbCrLf)
        Dim theResponse As String = LowlevelConnection.GetLastResponse
        If theResponse = "" Then
            mystatus = IMAPSTATUS.IMAP_STATUS_ERROR
            theLastError = IMAPERROR.IMAP_ERROR_PANIC
            RaiseEvent ErrorEvent(IMAPERROR.IMAP_ERROR_PANIC)
            LowlevelConnection.Send("? LOGOUT")
            Me.Dispose()
            Exit Sub
        ElseIf theResponse.ToLower.Contains("access is readonly") Then
            writeFailCounter += 1
            If writeFailCounter = MAXWRITEFAILS Then
                theLastError = IMAPERROR.IMAP_ERROR_MAXWRITEFAILS
                RaiseEvent ErrorEvent(IMAPERROR.IMAP_ERROR_MAXWRITEFAILS)
                LowlevelConnection.Send("? LOGOUT")
                Me.Dispose()
                Exit Sub
            End If
            RaiseEvent ErrorEvent(IMAPERROR.IMAP_ERROR_MAILBOXREADONLY)
            ' A read-only mailbox is still fetched, but this flag makes the sync skip every flag
            ' write below.
            showedReadOnlyWarning = True
        Else
            writeFailCounter = 0
        End If
        ' For example, "* 12 EXISTS" gives 12 messages, numbered 1 to 12 by sequence.
        foundmessages = CInt(Regex.Match(theResponse, "\*\s*(\d+)\s+EXISTS").Groups(1).Value)
        'GENERATE MESSAGES THAT HAVE BEEN DELETED
        Dim existing As New List(Of Integer)
        ' Starts as every cached UID. Each UID the server still lists is removed in the loop,
        ' leaving only UIDs that are gone from the server.
        For idx = 0 To messages.Count - 1
            existing.Add(messages.Item(idx).uniqueID)
        Next
        Dim thisResponse, uidResponse As String
        Dim theRegexMatches As MatchCollection
        Dim unreadMessages As New List(Of Integer)
        'GRAB LIST OF UNREAD MESSAGES FROM SERVER
        If foundmessages > 0 Then
            ' One response maps every sequence number to its UID. The loop below parses it per
            ' index.
            LowlevelConnection.Send("? FETCH 1:" & foundmessages & " UID")
            LowlevelConnection.WaitForAll(750)
            uidResponse = LowlevelConnection.GetLastResponse
            LowlevelConnection.Send("? UID SEARCH UNSEEN")
            LowlevelConnection.WaitForAll(750)
            ' Every run of digits in the "* SEARCH" line of the reply is taken as an unread UID.
            Dim rgx As New Regex("(\d+)(?!=:\d)")
            theRegexMatches = rgx.Matches(Regex.Match(LowlevelConnection.GetLastResponse, "\*\s+SEARCH[^\r\n]*").Value)
            For Each m As Match In theRegexMatches
                unreadMessages.Add(CInt(m.Groups(0).Value))
            Next
            ' The cache is reconciled before new messages are fetched, so a fetched message is
            ' never affected by m_changed.
            SyncUnread(unreadMessages)
        End If
        For idx = 1 To foundmessages
            ' For example, "* 3 FETCH (UID 57)" gives "57" when idx is 3.
            Dim thisUID = Regex.Match(uidResponse, "\*\s+" & idx & "\s+FETCH\s+\(UID\s+(\d+)\)").Groups(1).Value
            Dim SearchForUID As Integer = GetMessageByID(CInt(thisUID))
            If thisUID > hightestfetch Then hightestfetch = CInt(thisUID)
            If thisUID < lowestfetch Then lowestfetch = CInt(thisUID)
            If SearchForUID = -1 Then
                Dim newMessage As New message
                If unreadMessages.Contains(CInt(thisUID)) Then
                    newMessage.hasbeenRead = False
                Else
                    newMessage.hasbeenRead = True
                End If

                LowlevelConnection.Send("? UID FETCH " & thisUID & " ENVELOPE")
                LowlevelConnection.WaitFor("completed" & vbCrLf)
                thisResponse = LowlevelConnection.GetLastResponse
                With newMessage
                    ' NIL counts as a match, so positions stay aligned with the envelope fields.
                    ' With one address per list, items 2 to 5 are the From name, route, mailbox
                    ' and host. Sender and Reply-To take items 6 to 13, and the first To address
                    ' is items 14 to 17.
                    theRegexMatches = Regex.Matches(thisResponse, "(?:""([^()].+?)"")|NIL")
                    ' Keeps the text before the last space, which comes before the zone
                    ' offset. For example, "Tue, 3 Mar 2015 10:00:00 -0500" gives "Tue, 3 Mar
                    ' 2015 10:00:00". en-US culture makes day and month names parse the same
                    ' on any machine.
                    .m_date = DateTime.ParseExact(theRegexMatches.Item(0).Groups(1).Value.Substring(0, theRegexMatches.Item(0).Groups(1).Value.LastIndexOf(" ")), _
                                                  "ddd, d MMM yyyy HH:mm:ss", _
                                                  New System.Globalization.CultureInfo("en-US", True))
                    .m_subject = theRegexMatches.Item(1).Groups(1).Value
                    ' Formatted as "name" <mailbox@host>.
                    .m_from = """" & theRegexMatches.Item(2).Groups(1).Value & """ <" & theRegexMatches.Item(4).Groups(1).Value _
                        & "@" & theRegexMatches.Item(5).Groups(1).Value & ">"
                    .m_to = """" & theRegexMatches.Item(14).Groups(1).Value & """ <" & theRegexMatches.Item(16).Groups(1).Value _
                        & "@" & theRegexMatches.Item(17).Groups(1).Value & ">"
                    .uniqueID = CInt(thisUID)
                End With

                LowlevelConnection.Send("? UID FETCH " & CStr(thisUID) & " BODY[]")
                LowlevelConnection.WaitForAll(750)
                thisResponse = LowlevelConnection.GetLastResponse
                ' This exit leaves status at ERROR without LOGOUT or Dispose. A waiting Update
                ' then returns PANIC.
                If thisResponse = "" Then
                    mystatus = IMAPSTATUS.IMAP_STATUS_ERROR
                    theLastError = IMAPERROR.IMAP_ERROR_PANIC
                    RaiseEvent ErrorEvent(IMAPERROR.IMAP_ERROR_PANIC)
                    Exit Sub
                End If

                If Not newMessage.hasbeenRead Then updateRead = True
                FillBody(newMessage, thisResponse)
                messages.Add(newMessage)
                RaiseEvent NewMessage(CInt(thisUID))
            Else
                ' The UID is still on the server, so it is not deleted locally.
                existing.Remove(CInt(thisUID))
            End If
        Next
        If Not showedReadOnlyWarning Then
            If updateRead Then
                ' When some messages are read, the whole fetched UID range is marked Seen, and
                ' then each unread UID is cleared one by one. For example, with UIDs 10 to 14 and
                ' 12 unread, it sends STORE 10:14 (\Seen) and then STORE 12 FLAGS (). When every
                ' message is unread, the whole range is cleared at once.
                If unreadMessages.Count < foundmessages Then
                    'these can be done in bulk
                    LowlevelConnection.Send("? UID STORE " & lowestfetch & ":" & hightestfetch & " FLAGS (\Seen)")
                    LowlevelConnection.WaitForAll(750)
                    'these ol' bastards got to do one by one
                    Do While unreadMessages.Count > 0
                        ' FLAGS () replaces the whole flag set, so any other flags on this UID are
                        ' cleared too.
                        LowlevelConnection.Send("? UID STORE " & unreadMessages.Item(0) & " FLAGS ()")
                        LowlevelConnection.WaitForAll(200)
                        unreadMessages.RemoveAt(0)
                    Loop
                Else
                    LowlevelConnection.Send("? UID STORE " & lowestfetch & ":" & hightestfetch & " FLAGS ()")
                    LowlevelConnection.WaitForAll(750)
                End If
            End If
            ' Reset only on a writable sync, so a read-only mailbox keeps the pending flag write
            ' for a later sync.
            updateRead = False
        End If
        LowlevelConnection.Send("? LOGOUT")
        ' Local only, so it runs after LOGOUT. Each remaining UID leaves the cache and raises
        ' MessageDeleted.
        For idx = 0 To existing.Count - 1
            messages.RemoveAt(GetMessageByID(existing.Item(idx)))
            RaiseEvent MessageDeleted(existing.Item(idx))
        Next
        mystatus = IMAPSTATUS.IMAP_STATUS_READY
    End Sub

    'PROPERTIES
    Private Property mystatus() As IMAPSTATUS
        Get
            Return m_status
        End Get
        Set(ByVal value As IMAPSTATUS)
            ' Every assignment raises StatusChanged, even when the value is the same, on whichever
            ' thread made the change.
            m_status = value
            RaiseEvent StatusChanged(m_status)
        End Set
    End Property

    'METHODS
    Public Function DeleteMessage(ByVal uniqueID As Integer) As IMAPERROR
        ' While polling, the delete waits for the next timed sync, and OK is returned before the
        ' server is contacted.
        If polling Then
            messagesToDelete.Add(uniqueID)
            Return IMAPERROR.IMAP_ERROR_OK
        End If
        Dim myList As New List(Of Integer)
        myList.Add(uniqueID)
        ' Without polling, the delete runs at once on the caller's thread.
        Return Delete(myList)
    End Function
    Public Sub UpdateReadMessages(Optional ByVal DoIt As Boolean = True)
        updateRead = DoIt
    End Sub
    ''' <summary>
    ''' Returns INPROGRESS unless READY, otherwise starts a sync and waits in 350 ms steps while
    ''' BUSY. Any final status other than ERROR, DISPOSED included, returns OK.
    ''' </summary>
    Public Function Update() As IMAPERROR
        If Not mystatus = IMAPSTATUS.IMAP_STATUS_READY Then Return IMAPERROR.IMAP_ERROR_INPROGRESS
        UpdateMessages()
        Do While mystatus = IMAPSTATUS.IMAP_STATUS_BUSY
            Threading.Thread.Sleep(350)
        Loop
        If mystatus = IMAPSTATUS.IMAP_STATUS_ERROR Then
            RaiseEvent ErrorEvent(LastError)
            Return LastError
        End If
        Return IMAPERROR.IMAP_ERROR_OK
    End Function

    'READONLY PROPERTIES
    Public ReadOnly Property Status() As IMAPSTATUS
        Get
            Return mystatus
        End Get
    End Property
    Public ReadOnly Property LastError() As IMAPERROR
        Get
            Return theLastError
        End Get
    End Property
    Public ReadOnly Property GetAllIDs() As Integer()
        Get
            ' Sized for every cached message, then cut to those that are not queued for delete.
            ' A queued ID that is no longer cached, or is queued twice, takes no slot.
            Dim allIDs(messages.Count - 1) As Integer
            Dim nextid As Integer = 0
            For i As Integer = 0 To messages.Count - 1
                If Not messagesToDelete.Contains(messages.Item(i).ID) Then
                    allIDs(nextid) = messages.Item(i).ID
                    nextid += 1
                End If
            Next
            ' When every cached message is queued, nextid is 0, and ReDim to -1 yields an empty
            ' array.
            ReDim Preserve allIDs(nextid - 1)
            Return allIDs
        End Get
    End Property
    ''' <summary>
    ''' Default property, so mailbox(uid) works. An unknown UID sets BADMSG and returns Nothing.
    ''' </summary>
    Default Public ReadOnly Property GetMessage(ByVal uniqueID As Integer) As message
        Get
            Dim idx As Integer = GetMessageByID(uniqueID)
            If idx = -1 Then
                theLastError = IMAPERROR.IMAP_ERROR_BADMSG
                Return Nothing
            End If
            ' Returns the cached instance, so setting Read on it is pushed to the server by a
            ' later sync.
            Return messages.Item(idx)
        End Get
    End Property

    'EVENTS
    Public Event NewMessage(ByVal uniqueID As Integer)
    Public Event MessageDeleted(ByVal uniqueID As Integer)
    Public Event StatusChanged(ByVal status As IMAPSTATUS)
    Public Event ErrorEvent(ByVal theError As IMAPERROR)
    ''' <summary>
    ''' Raised only from SyncUnread, when the server reports as read a message that was unread
    ''' locally.
    ''' </summary>
    Public Event MessageRead(ByVal uniqueID As Integer)
End Class
