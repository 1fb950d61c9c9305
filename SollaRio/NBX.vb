Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Collections.Generic

''' <summary>
''' Wraps one NBX reached at nbxAddress. Admin web pages are scraped and submitted with the
''' administrator credential, and call records come from a billing text download. Voice messages
''' come over port 143 through the Telnet object, and fetched call records are archived in
''' SollaRio.CDR in the working directory.
''' </summary>
Public Class NBX
    ''' <summary>
    ''' Host name or address used in every URL and for the port 143 connection; while it is empty,
    ''' every method that checks it returns early.
    ''' </summary>
    Private nbxAddress As String
    ''' <summary>
    ''' Password sent with the fixed user name "administrator" to the admin pages; each method that
    ''' uses it returns early while it is empty.
    ''' </summary>
    Private nbxAdminPass As String
    ''' <summary>
    ''' Password placed in the billing.txt query string; GetCallData and GetCallArchive return
    ''' NBXERROR_NEEDMOREINFO while it is empty.
    ''' </summary>
    Private nbxBillingPass As String
    ''' <summary>
    ''' Result of the last operation, read through GetLastError; some paths set it directly without
    ''' raising Status.
    ''' </summary>
    Private lastError As NBXError
    ''' <summary>
    ''' Estimated size of the message being downloaded, set by GetMessages and paired with the byte
    ''' count in MSGDOWNLOADING events.
    ''' </summary>
    Private messageSize As String

    ''' <summary>
    ''' Call records loaded by RestoreCallData, replaced by GetCallData and merged by
    ''' GetCallArchive; the last two leave it sorted by start time.
    ''' </summary>
    Private theCallData() As CallDataType
    ''' <summary>
    ''' Filled by GetAccountCodes and by UpdateAccountCodes; Nothing until one of them runs.
    ''' </summary>
    Private theAccountCodes() As AccountCodeType
    ''' <summary>
    ''' Filled by GetUsers; the name-based Users lookup needs it set.
    ''' </summary>
    Private theUsers() As UserType
    ''' <summary>
    ''' Declared WithEvents so theNBX_progress receives download progress; GetMessages creates a new
    ''' connection on each call.
    ''' </summary>
    Private WithEvents theNBX As Telnet

    ''' <summary>
    ''' Day the archive file was last written. It is stored in the file header, and GetCallArchive
    ''' uses it as the start date of the incremental fetch and to detect an archive older than 61
    ''' days.
    ''' </summary>
    Private CDRdate As DateTime
    ''' <summary>
    ''' Filled by GetSpeedDials as a fixed 100-slot array.
    ''' </summary>
    Private theSpeedDials() As SpeedDialType

    ''' <summary>
    ''' Loads any existing archive straight away, so CallData and the archive date are ready before
    ''' GetCallArchive merges new records into them. Empty optional passwords make the related
    ''' methods return NBXERROR_NEEDMOREINFO until the properties are set.
    ''' </summary>
    Public Sub New(ByVal nbxAddr As String, Optional ByVal nbxBill As String = "", Optional ByVal nbxAdmin As String = "")
        nbxAddress = nbxAddr
        nbxAdminPass = nbxAdmin
        nbxBillingPass = nbxBill
        If My.Computer.FileSystem.FileExists("SollaRio.CDR") Then
            RestoreCallData()
        End If
    End Sub

    ''' <summary>
    ''' Loads the archive the same way as the other constructor; the address and both passwords must
    ''' be set through the properties before any network method will run.
    ''' </summary>
    Public Sub New()
        nbxAddress = String.Empty
        nbxAdminPass = String.Empty
        nbxBillingPass = String.Empty

        If My.Computer.FileSystem.FileExists("SollaRio.CDR") Then
            RestoreCallData()
        End If
    End Sub

    ''' <summary>
    ''' Central failure path: records the code and raises Status with MSGERROR and the enum's
    ''' numeric value as text. For example, NBXERROR_NOCONNECT gives "3", because the enum counts
    ''' from 0 in declaration order.
    ''' </summary>
    Private Sub DoError(ByVal theError As NBXError)
        lastError = theError
        RaiseEvent Status(NBXStatus.MSGERROR, Val(theError))
    End Sub

    ''' <summary>
    ''' Forwards Telnet progress as downloaded bytes and estimate joined by "_". Str adds a leading
    ''' space, so 5000 bytes of a 1740 estimate give " 5000_1740".
    ''' </summary>
    Private Sub theNBX_progress(ByVal downloaded As Long) Handles theNBX.progress
        RaiseEvent Status(NBXStatus.MSGDOWNLOADING, Str(downloaded) & "_" & messageSize)
    End Sub

    ''' <summary>
    ''' Writes theCallData to SollaRio.CDR as fixed-width ASCII. A 100-byte header holds the save
    ''' day's ToBinary value as text at offset 0 and the record count at 50. Then each call takes
    ''' 400 bytes in eight 50-byte slots: auth code, originating extension, originating name, party
    ''' called, duration, start time, type number, destination extension. RestoreCallData reads this
    ''' exact layout, so a change here needs the same change there.
    ''' </summary>
    Private Sub SaveCallData()
        Dim CDRvar As Byte()
        Dim NoCallsVar As Byte()
        Dim ptr As Long
        Dim temp(7)() As Byte
        ' An upper bound of 400*n+100 gives 400*n+101 bytes; for 3 calls the records start at 100,
        ' 500 and 900, and the file is 1301 bytes long.
        Dim CDRarray(400 * theCallData.GetLength(0) + 100) As Byte

        ' The Long from ToBinary and the record count are converted to their decimal text before
        ' encoding, so both header values are stored as digits.
        CDRvar = Encoding.ASCII.GetBytes(Today.ToBinary)
        NoCallsVar = Encoding.ASCII.GetBytes(theCallData.GetLength(0))

        'copy the above values into the destination array
        Buffer.BlockCopy(CDRvar, 0, CDRarray, 0, CDRvar.GetLength(0))
        Buffer.BlockCopy(NoCallsVar, 0, CDRarray, 50, NoCallsVar.GetLength(0))

        ptr = 100

        Dim aCall As CallDataType
        For Each aCall In theCallData
            ' Names are cut to 50 characters, the width of one slot. aCall is a copy of the
            ' structure, so the cut affects only the saved bytes, not theCallData.
            If aCall.OriginatingName.Length > 50 Then
                aCall.OriginatingName = aCall.OriginatingName.Substring(0, 50)
            End If
            If aCall.PartyCalled.Length > 50 Then
                aCall.PartyCalled = aCall.PartyCalled.Substring(0, 50)
            End If
            temp(0) = Encoding.ASCII.GetBytes(aCall.authCode)
            temp(1) = Encoding.ASCII.GetBytes(aCall.OriginatingExtension)
            temp(2) = Encoding.ASCII.GetBytes(aCall.OriginatingName)
            temp(3) = Encoding.ASCII.GetBytes(aCall.PartyCalled)
            temp(4) = Encoding.ASCII.GetBytes(CStr(aCall.secondDuration))
            temp(5) = Encoding.ASCII.GetBytes(aCall.startTime.ToBinary)
            temp(6) = Encoding.ASCII.GetBytes(CInt(aCall.theType))
            temp(7) = Encoding.ASCII.GetBytes(aCall.DestinationExtension)
            ' Each field is copied to the start of its slot, and ptr advances a full 50 bytes
            ' whatever the field length, so each record spans 400 bytes; unused bytes stay zero.
            Buffer.BlockCopy(temp(0), 0, CDRarray, ptr, temp(0).GetLength(0))
            ptr += 50
            Buffer.BlockCopy(temp(1), 0, CDRarray, ptr, temp(1).GetLength(0))
            ptr += 50
            Buffer.BlockCopy(temp(2), 0, CDRarray, ptr, temp(2).GetLength(0))
            ptr += 50
            Buffer.BlockCopy(temp(3), 0, CDRarray, ptr, temp(3).GetLength(0))
            ptr += 50
            Buffer.BlockCopy(temp(4), 0, CDRarray, ptr, temp(4).GetLength(0))
            ptr += 50
            Buffer.BlockCopy(temp(5), 0, CDRarray, ptr, temp(5).GetLength(0))
            ptr += 50
            Buffer.BlockCopy(temp(6), 0, CDRarray, ptr, temp(6).GetLength(0))
            ptr += 50
            Buffer.BlockCopy(temp(7), 0, CDRarray, ptr, temp(7).GetLength(0))
            ptr += 50
        Next

        ' Replaces the whole file; CDRdate then becomes today, the date GetCallArchive will next
        ' fetch from.
        My.Computer.FileSystem.WriteAllBytes("SollaRio.CDR", CDRarray, False)
        CDRdate = Today
    End Sub

    ''' <summary>
    ''' Reverses SaveCallData: reads the header, sizes theCallData from the stored count, then
    ''' decodes each 400-byte record slot by slot.
    ''' </summary>
    Private Sub RestoreCallData()
        Dim theCallArray() As Byte
        Dim temp(7)() As Byte
        Dim dateVar As Byte()
        Dim NoCallsVar As Byte()
        Dim ptr As Long

        theCallArray = My.Computer.FileSystem.ReadAllBytes("SollaRio.CDR")
        dateVar = New Byte(50) {}
        NoCallsVar = New Byte(50) {}

        ' Only 50 bytes of each header slot are copied; New Byte(50) sets the upper bound, so each
        ' buffer holds 51 bytes.
        Buffer.BlockCopy(theCallArray, 0, dateVar, 0, 50)
        Buffer.BlockCopy(theCallArray, 50, NoCallsVar, 0, 50)

        CDRdate = DateTime.FromBinary(Encoding.ASCII.GetString(dateVar))
        ' A saved date later than now is reported through CALLDATAINFUTURE, but the records are
        ' still loaded.
        If CDRdate > Now Then
            RaiseEvent Status(NBXStatus.CALLDATAINFUTURE, CDRdate.ToString)
        End If
        ' A stored count of 0 gives an empty array with upper bound -1, so the record loop below
        ' reads nothing.
        ReDim theCallData(CInt(Encoding.ASCII.GetString(NoCallsVar)) - 1)
        Dim Idx As Integer
        ptr = 100
        Idx = 0
        ReDim temp(7)
        Dim tempArray(49) As Byte
        For Idx = 0 To 49
            tempArray(Idx) = 0
        Next
        Idx = 0
        ' Each slot gets its own 50-byte buffer, and every BlockCopy below overwrites all 50
        ' bytes, so no bytes from the previous record carry over.
        temp(0) = tempArray.Clone
        temp(1) = tempArray.Clone
        temp(2) = tempArray.Clone
        temp(3) = tempArray.Clone
        temp(4) = tempArray.Clone
        temp(5) = tempArray.Clone
        temp(6) = tempArray.Clone
        temp(7) = tempArray.Clone

        For Idx = 0 To theCallData.GetUpperBound(0)
            Buffer.BlockCopy(theCallArray, ptr, temp(0), 0, 50)
            ptr += 50
            Buffer.BlockCopy(theCallArray, ptr, temp(1), 0, 50)
            ptr += 50
            Buffer.BlockCopy(theCallArray, ptr, temp(2), 0, 50)
            ptr += 50
            Buffer.BlockCopy(theCallArray, ptr, temp(3), 0, 50)
            ptr += 50
            Buffer.BlockCopy(theCallArray, ptr, temp(4), 0, 50)
            ptr += 50
            Buffer.BlockCopy(theCallArray, ptr, temp(5), 0, 50)
            ptr += 50
            Buffer.BlockCopy(theCallArray, ptr, temp(6), 0, 50)
            ptr += 50
            Buffer.BlockCopy(theCallArray, ptr, temp(7), 0, 50)
            ptr += 50
            With theCallData(Idx)
                ' Strips the zero padding written by SaveCallData; secondDuration and theType are
                ' converted implicitly from their digit text, and startTime from the ToBinary
                ' text.
                .authCode = Encoding.ASCII.GetString(temp(0)).Replace(Chr(0), String.Empty)
                .OriginatingExtension = Encoding.ASCII.GetString(temp(1)).Replace(Chr(0), String.Empty)
                .OriginatingName = Encoding.ASCII.GetString(temp(2)).Replace(Chr(0), String.Empty)
                .PartyCalled = Encoding.ASCII.GetString(temp(3)).Replace(Chr(0), String.Empty)
                .secondDuration = Encoding.ASCII.GetString(temp(4)).Replace(Chr(0), String.Empty)
                .startTime = DateTime.FromBinary(Encoding.ASCII.GetString(temp(5)).Replace(Chr(0), String.Empty))
                .theType = Encoding.ASCII.GetString(temp(6)).Replace(Chr(0), String.Empty)
                .DestinationExtension = Encoding.ASCII.GetString(temp(7)).Replace(Chr(0), String.Empty)
            End With
        Next

    End Sub

    ''' <summary>
    ''' Tries two ways at once to find an NBX on the local network. An NBXFinder listens for a
    ''' multicast answer; meanwhile, for each local address, a broadcast ping fills the ARP cache
    ''' and the output of arp -a is searched for the text 00-e0-bb. theAddress receives the result;
    ''' NBXERROR_OK means found, and any other outcome, including an exception, returns
    ''' NBXERROR_NBXBADRESPONSE.
    ''' </summary>
    Public Shared Function FindNBX(ByRef theAddress As String) As NBXError
        Dim arpFound As Boolean
        arpFound = False

        Try
            If My.Computer.Network.IsAvailable Then
                Dim timer As Integer
                Dim thisAddress As IPAddress
                Dim hostname As IPHostEntry
                Dim ipList() As IPAddress
                Dim subnet As String
                ' Created before the ping loop, so it is already listening while the pings run.
                Dim theFinder As New NBXFinder

                hostname = Dns.GetHostEntry(Environment.MachineName)
                ipList = hostname.AddressList
                For Each thisAddress In ipList
                    subnet = thisAddress.ToString
                    ' Keeps the first three octets and appends .255, turning a.b.c.d into
                    ' a.b.c.255.
                    subnet = subnet.Substring(0, subnet.LastIndexOf("."))
                    subnet &= ".255"

                    Dim pingproc As New Process
                    pingproc.StartInfo.FileName = "C:\windows\system32\ping.exe"
                    pingproc.StartInfo.UseShellExecute = False
                    ' Two echo requests with a 200 ms wait each; WaitForExit blocks until ping
                    ' ends, so the ARP cache is filled before arp reads it.
                    pingproc.StartInfo.Arguments = subnet & " -n 2 -w 200"
                    pingproc.StartInfo.CreateNoWindow = True
                    pingproc.Start()
                    pingproc.WaitForExit()
                    Dim theProcess As New Process
                    Dim arpOut As String
                    theProcess.StartInfo.FileName = "C:\windows\system32\arp.exe"
                    theProcess.StartInfo.UseShellExecute = False
                    theProcess.StartInfo.Arguments = "-a"
                    theProcess.StartInfo.RedirectStandardOutput = True
                    theProcess.StartInfo.CreateNoWindow = True

                    theProcess.Start()
                    theProcess.WaitForExit()

                    arpOut = theProcess.StandardOutput.ReadToEnd

                    If arpOut.Contains("00-e0-bb") Then
                        ' The address is the 22 characters before the first match, trimmed, read
                        ' from the same arp -a output line. A match found for a later local
                        ' address overwrites an earlier one.
                        theAddress = arpOut.Substring(arpOut.IndexOf("00-e0-bb") - 22, 22).Trim
                        arpFound = True
                    End If

                Next

                ' timer starts at zero by default, so this waits for the finder at most five 200
                ' ms sleeps, about one second.
                While theFinder.IsAddressFound = False And timer < 1000
                    System.Threading.Thread.Sleep(200)
                    timer += 200
                End While
                ' Closed whether or not an answer came, so a later search can bind the same port.
                theFinder.Close()

                ' A finder answer wins over an ARP match and overwrites any address already taken
                ' from arp.
                If theFinder.IsAddressFound Then
                    theAddress = theFinder.Address
                    FindNBX = NBXError.NBXERROR_OK
                    Exit Function
                End If

                ' An ARP match alone also counts as found; theAddress already holds it.
                If arpFound Then
                    FindNBX = NBXError.NBXERROR_OK
                    Exit Function
                End If

            End If

        Catch ex As Exception

        End Try
        ' Reached when the network is unavailable, nothing answered, or anything above threw.
        FindNBX = NBXError.NBXERROR_NBXBADRESPONSE

    End Function

    ''' <summary>
    ''' Downloads every message of one mailbox as .wav files using IMAP commands on port 143. It
    ''' logs in, selects INBOX, then for each message fetches the size, fetches the full body, cuts
    ''' out the base64 attachment and writes it. With destructive set, each saved message is flagged
    ''' deleted and the mailbox is expunged at the end; Status events report the count, per-message
    ''' progress and each saved file.
    ''' </summary>
    Public Function GetMessages(ByVal mailBox As Integer, ByVal mailBoxPass As String, ByVal SaveTo As String, Optional ByVal destructive As Boolean = False) As NBXError
        Dim theResponse As String = String.Empty
        Dim msgCount As Integer = 0
        Dim x As Integer
        Dim y As Integer
        Dim theChar As Integer
        Dim msgDate As String
        Dim byteResponse() As Byte
        Dim tempString As String


        tempString = String.Empty

        ' Because theNBX is declared WithEvents, assigning the new connection attaches
        ' theNBX_progress to it.
        theNBX = New Telnet(nbxAddress, 143, True)

        ' Timestamp prefix shared by every file of this run; message 2 is saved as SaveTo + prefix
        ' + "2.wav". SaveTo is joined as is, so it must end with a path separator to name a
        ' folder.
        msgDate = Format(Now, "MMMddyyhhmm-")

        If theNBX.isConnected = False Then
            DoError(NBXError.NBXERROR_NOCONNECT)
            Return NBXError.NBXERROR_NOCONNECT
        End If

        ' Every command carries the tag "?". The login result is not checked here; a rejected
        ' login shows up as the failed SELECT that follows.
        theNBX.Send("ready" & vbCrLf, "? LOGIN """ & Trim(Str(mailBox)) & """ """ & mailBoxPass & """")

        If theNBX.Send("completed" & vbCrLf, "? Select INBOX") = False Then
            DoError(NBXError.NBXERROR_BADCREDENTIALS)
            Return NBXError.NBXERROR_BADCREDENTIALS
        End If
        theNBX.WaitFor("completed" & vbCrLf)

        theResponse = theNBX.GetLastResponse

        If theResponse = "" Then
            DoError(NBXError.NBXERROR_NOCONNECT)
            Return NBXError.NBXERROR_NOCONNECT
        End If

        ' Expects the reply to begin with the untagged EXISTS line. For "* 3 EXISTS",
        ' IndexOf("EXISTS") is 4, Substring(1, 3) is " 3 ", and Val gives 3.
        msgCount = Val(theResponse.Substring(1, theResponse.IndexOf("EXISTS") - 1))

        RaiseEvent Status(NBXStatus.MSGAMOUNT, msgCount)

        ' An empty mailbox logs out and returns success without creating any file.
        If msgCount = 0 Then
            theNBX.Send("? LOGOUT")
            RaiseEvent Status(NBXStatus.MSGMAILBOXEMPTY, String.Empty)
            Return NBXError.NBXERROR_OK
        End If

        For x = 1 To msgCount
            theNBX.Send("? FETCH " & Trim(Str(x)) & " BODY")
            theNBX.WaitFor("completed" & vbCrLf)
            ' A timeout on either fetch ends the run; files saved for earlier messages remain.
            If theNBX.HasTimedOut Then
                DoError(NBXError.NBXERROR_NBXBADRESPONSE)
                Return NBXError.NBXERROR_NBXBADRESPONSE
            End If
            tempString = theNBX.GetLastResponse
            ' Adding 8 skips the quoted SIZE key and two more characters to reach the value, which
            ' ends at the next quote. A value of 1000 becomes Str(1340) + 400, trimmed to "1740",
            ' the estimate shown in progress events.
            theChar = tempString.IndexOf(Chr(&H22) & "SIZE" & Chr(&H22)) + 8
            y = tempString.IndexOf(Chr(&H22), theChar)
            tempString = tempString.Substring(theChar, y - theChar)
            tempString = Trim(Str(Val(tempString) * 1.34) + 400)
            messageSize = tempString

            RaiseEvent Status(NBXStatus.MSGNEWMESSAGE, Trim(Str(x)) & "_" & Trim(Str(msgCount)))

            theNBX.Send("? FETCH " & Trim(Str(x)) & " BODY[]")
            ' Progress capture is on only during the body fetch, so MSGDOWNLOADING events cover
            ' message data and not the other commands.
            theNBX.CaptureProgress = True
            theNBX.WaitFor("completed" & vbCrLf)
            theNBX.CaptureProgress = False
            If theNBX.HasTimedOut Then
                DoError(NBXError.NBXERROR_NBXBADRESPONSE)
                Return NBXError.NBXERROR_NBXBADRESPONSE
            End If

            tempString = theNBX.GetLastResponse
            ' The attachment text starts 9 characters after the first ".wav" that follows
            ' Content-Disposition. It runs through the character two before the next "--Part"
            ' marker, inclusive; Convert.FromBase64String ignores the line breaks inside it.
            theChar = tempString.IndexOf("Content-Disposition:")
            theChar = tempString.IndexOf(".wav", theChar) + 9
            y = tempString.IndexOf("--Part", theChar) - 2
            tempString = tempString.Substring(theChar, y - theChar + 1)

            byteResponse = Convert.FromBase64String(tempString)

            ' A file with the same name is replaced, since append is False.
            My.Computer.FileSystem.WriteAllBytes(SaveTo & msgDate & Trim(Str(x)) & ".wav", byteResponse, False)
            If destructive Then
                ' Messages are only flagged here and are removed by the EXPUNGE after the loop, so
                ' message numbers stay valid for the remaining fetches.
                theNBX.Send("? STORE " & Trim(Str(x)) & " +FLAGS (\Seen \Deleted)")
                theNBX.WaitFor("completed" & vbCrLf)
            End If

            RaiseEvent Status(NBXStatus.MSGDOWNLOADED, SaveTo & msgDate & Trim(Str(x)) & ".wav")

        Next

        If destructive Then
            theNBX.Send("? EXPUNGE")
            theNBX.WaitFor("messages" & vbCrLf)
            RaiseEvent Status(NBXStatus.MSGALLDELETED, "0")
        End If

        theNBX.Send("? LOGOUT")

        ' On success lastError is set directly; the connection object stays in theNBX until the
        ' next call.
        lastError = NBXError.NBXERROR_OK
        Return NBXError.NBXERROR_OK

    End Function

    ''' <summary>
    ''' Downloads billing records from StartDate onward and replaces theCallData with them, sorted
    ''' by start time. Lines are split on carriage returns, and comma fields are mapped by position.
    ''' theCallData is replaced only after every line has parsed, so a failure leaves the previous
    ''' records in place.
    ''' </summary>
    Public Function GetCallData(ByVal StartDate As DateTime) As NBXError

        If nbxAddress = String.Empty Or nbxBillingPass = String.Empty Then
            DoError(NBXError.NBXERROR_NEEDMOREINFO)
            Return NBXError.NBXERROR_NEEDMOREINFO
        End If

        Try
            Dim theString As String
            Dim theStream As Stream
            Dim theRequest As WebRequest
            Dim lookvar As Long
            Dim aCall As String
            Dim tempArray() As String
            Dim tempCallData() As String
            Dim sr As StreamReader
            Dim theResponse As HttpWebResponse
            Dim tempDateString As String

            ' The date goes into the query string as separate year, month and day values after the
            ' billing password.
            theRequest = WebRequest.Create("http://" & nbxAddress & "/htfs0/billing.txt" & "?billing," & nbxBillingPass & "," & Format(StartDate, "yyyy") & "," & Format(StartDate, "MM") & "," & Format(StartDate, "dd"))
            theRequest.Credentials = System.Net.CredentialCache.DefaultCredentials
            ' Ten minutes.
            theRequest.Timeout = 600000
            theResponse = theRequest.GetResponse
            theStream = theResponse.GetResponseStream()

            sr = New StreamReader(theStream)

            theString = sr.ReadToEnd
            sr.Close()

            ' Removes each ":VERSION" marker together with the 26 characters starting at it,
            ' repeating until none is left.
            While theString.IndexOf(":VERSION") <> -1
                theString = theString.Remove(theString.IndexOf(":VERSION"), 26)
            End While

            tempArray = theString.Split(vbCr)
            ' No carriage return means no record lines; a StartDate after now is then reported as
            ' a future request rather than as missing data.
            If tempArray.GetLength(0) < 2 Then
                If StartDate > Now Then
                    DoError(NBXError.NBXERROR_REQFUTUREDATA)
                    Return NBXError.NBXERROR_REQFUTUREDATA
                Else
                    DoError(NBXError.NBXERROR_NOCALLDATA)
                    Return NBXError.NBXERROR_NOCALLDATA
                End If
            End If

            lookvar = 0
            ' One slot fewer than the pieces from Split, because text ending in a line break
            ' leaves an empty last piece: "a" CR LF "b" CR LF splits into 3 pieces and gets 2
            ' slots.
            Dim newCallData(tempArray.GetUpperBound(0) - 1) As CallDataType
            For Each aCall In tempArray
                ' Splitting on vbCr leaves the line feed at the start of each piece, so it is
                ' removed here, and blank pieces are skipped without using a slot.
                aCall = aCall.Replace(vbCr, String.Empty)
                aCall = aCall.Replace(vbLf, String.Empty)
                If aCall <> "" Then
                    ' All double quotes are dropped before splitting on commas, so the indexes
                    ' below count raw comma positions.
                    tempCallData = (aCall.Replace(Chr(&H22), String.Empty)).Split(",")
                    With newCallData(lookvar)
                        tempCallData(0) = tempCallData(0).Replace("@", "")
                        ' Field 0 is the date, with any "@" removed, and field 14 is the time.
                        ' Together they must match yyyy/MM/dd HH:mm:ss in the en-US culture; any
                        ' other shape throws and fails the whole download.
                        tempDateString = tempCallData(0) & " " & tempCallData(14)
                        ' Field 5 is the call type by number, using CallType's numbering.
                        .theType = Val(tempCallData(5))
                        .OriginatingExtension = tempCallData(6)
                        .OriginatingName = tempCallData(7)
                        .startTime = DateTime.ParseExact(tempDateString, "yyyy/MM/dd HH:mm:ss", New System.Globalization.CultureInfo("en-US", True))
                        .secondDuration = Val(tempCallData(15))
                        .PartyCalled = tempCallData(16)
                        .authCode = tempCallData(9)
                        .DestinationExtension = tempCallData(11)
                    End With
                    lookvar += 1
                End If
            Next
            theCallData = newCallData
        Catch

            DoError(NBXError.NBXERROR_NBXBADRESPONSE)
            Return NBXError.NBXERROR_NBXBADRESPONSE

        End Try

        ' Leaves CallData in chronological order by startTime.
        Array.Sort(theCallData, New NbxCallComparer)

        lastError = NBXError.NBXERROR_OK
        Return NBXError.NBXERROR_OK

    End Function

    ''' <summary>
    ''' Keeps the archive file current. With an archive, records from CDRdate onward are fetched,
    ''' those whose start time matches no archived call are appended, and everything is sorted and
    ''' saved. An archive older than 61 days still merges but returns NBXERROR_NORECORDS. Without an
    ''' archive, the last 61 days are fetched and saved, unless dontInitialize makes it return
    ''' NBXERROR_WOULDINITIALIZE instead.
    ''' </summary>
    Public Function GetCallArchive(Optional ByVal dontInitialize As Boolean = False) As NBXError
        ' This early return neither raises Status nor sets lastError.
        If nbxAddress = "" Or nbxBillingPass = "" Then Return NBXError.NBXERROR_NEEDMOREINFO

        Dim fileError As NBXError
        Dim callStack As Stack(Of CallDataType)
        Dim backupArray() As CallDataType
        Dim callFound As Boolean
        Dim arraySize, ptr As Long


        If My.Computer.FileSystem.FileExists("SollaRio.CDR") Then
            If CDRdate.AddDays(61) < Today Then
                DoError(NBXError.NBXERROR_NORECORDS)
                fileError = NBXError.NBXERROR_NORECORDS
            Else
                fileError = NBXError.NBXERROR_OK
            End If
            ' Snapshot of the restored archive, taken before GetCallData replaces theCallData; new
            ' records are merged into it.
            backupArray = theCallData.Clone()
            ' On failure lastError already holds GetCallData's code, and theCallData is unchanged.
            If GetCallData(CDRdate) <> NBXError.NBXERROR_OK Then
                Return lastError
            End If

            callStack = New Stack(Of CallDataType)

            ' Start time is the only duplicate key: a fetched call whose startTime equals any
            ' archived call's is skipped even if its other fields differ. Each check scans the
            ' whole archive.
            For Each aCall As CallDataType In theCallData
                callFound = True
                For ptr = 0 To backupArray.GetUpperBound(0)
                    If backupArray(ptr).startTime = aCall.startTime Then
                        callFound = False
                        Exit For
                    End If
                Next
                If callFound Then
                    callStack.Push(aCall)
                End If

            Next

            ' With 10 archived calls (upper bound 9) and 3 new ones, the array grows to upper
            ' bound 12 and slots 10 to 12 are filled. Popping reverses their order, which the sort
            ' below undoes.
            arraySize = backupArray.GetUpperBound(0)

            ReDim Preserve backupArray(arraySize + callStack.Count)

            For ptr = arraySize + 1 To arraySize + callStack.Count
                backupArray(ptr) = callStack.Pop
            Next

            theCallData = backupArray
            Array.Sort(theCallData, New NbxCallComparer)
            ' Saving also moves CDRdate to today, so the next merge fetches from today.
            SaveCallData()

            Return fileError
        Else

            If dontInitialize Then
                DoError(NBXError.NBXERROR_WOULDINITIALIZE)
                Return NBXError.NBXERROR_WOULDINITIALIZE
            End If
            ' Starts 61 days before today, the same span as the staleness check above.
            If GetCallData(Today.AddDays(-61)) <> NBXError.NBXERROR_OK Then
                Return lastError
            End If
            SaveCallData()
            lastError = NBXError.NBXERROR_OK
            Return NBXError.NBXERROR_OK
        End If

    End Function

    ''' <summary>
    ''' Deletes only the file; theCallData and CDRdate in memory stay as they are. A later
    ''' GetCallArchive on this instance then builds a new 61-day archive.
    ''' </summary>
    Public Function PurgeArchive() As Boolean
        If My.Computer.FileSystem.FileExists("SollaRio.CDR") Then
            My.Computer.FileSystem.DeleteFile("SollaRio.CDR")
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Scrapes the serial number from the system settings page; on any failure it returns an empty
    ''' string, with the code in lastError.
    ''' </summary>
    Public Function GetSerial() As String
        If nbxAdminPass = "" Or nbxAddress = "" Then
            DoError(NBXError.NBXERROR_NEEDMOREINFO)
            Return String.Empty
        End If

        Dim begin, ptr As Integer
        Dim theString, theSerial As String

        Dim theRequest As WebRequest = WebRequest.Create("http://" & nbxAddress & "/sec_cont/system/sysset.htm")
        theRequest.Credentials = New System.Net.NetworkCredential("administrator", nbxAdminPass)
        Dim theResponse As HttpWebResponse
        Try
            theResponse = theRequest.GetResponse
        Catch

            DoError(NBXError.NBXERROR_NBXBADRESPONSE)
            Return ""

        End Try

        Try
            Dim theStream As Stream = theResponse.GetResponseStream
            Dim sr As New StreamReader(theStream)
            theString = sr.ReadToEnd
            sr.Close()
        Catch

            DoError(NBXError.NBXERROR_NBXBADRESPONSE)
            Return String.Empty

        End Try

        begin = theString.IndexOf("Serial #")
        If begin = -1 Then
            DoError(NBXError.NBXERROR_NBXBADRESPONSE)
            Return String.Empty
        End If
        ' Adding 8 skips "SIZE=-1" (7 characters) and one more to reach the text, which runs to
        ' the next "<" and is trimmed.
        begin = theString.IndexOf("SIZE=-1", begin) + 8
        ptr = theString.IndexOf("<", begin)
        theSerial = theString.Substring(begin, ptr - begin).Trim
        ' At most one zero is added: a 9-character serial becomes 10 characters, but an
        ' 8-character one only becomes 9.
        If theSerial.Length < 10 Then       'needs to be padded with a zero
            theSerial = "0" & theSerial
        End If

        lastError = NBXError.NBXERROR_OK
        Return theSerial


    End Function

    ''' <summary>
    ''' One account code as read from or written to the NBX; isPublic maps to the IsPublic form
    ''' flag.
    ''' </summary>
    Public Structure AccountCodeType

        Public Code As String
        Public Name As String
        Public Description As String
        Public isPublic As Boolean

    End Structure

    ''' <summary>
    ''' Reads the options of the AccountCodeList select on the account codes page into
    ''' theAccountCodes. NBXERROR_NORECORDS means the list exists but has no options, and
    ''' theAccountCodes is left unchanged.
    ''' </summary>
    Public Function GetAccountCodes() As NBXError
        If nbxAdminPass = "" Or nbxAddress = "" Then
            DoError(NBXError.NBXERROR_NEEDMOREINFO)
            Return NBXError.NBXERROR_NEEDMOREINFO
        End If


        Dim begin, ptr As Integer
        Dim tempValue As Object
        Dim theString As String
        Dim theArray() As String, theArray2() As String, accountCode As String
        Dim theRequest As WebRequest = WebRequest.Create("http://" & nbxAddress & "/sec_cont/users/actcodes.htm")
        theRequest.Credentials = New System.Net.NetworkCredential("administrator", nbxAdminPass)
        Dim theResponse As HttpWebResponse
        Try
            theResponse = theRequest.GetResponse
            Dim theStream As Stream = theResponse.GetResponseStream()
            Dim sr As New StreamReader(theStream)
            theString = sr.ReadToEnd()
            sr.Close()
        Catch
            DoError(NBXError.NBXERROR_NBXBADRESPONSE)
            Return NBXError.NBXERROR_NBXBADRESPONSE
        End Try


        begin = theString.IndexOf("name=AccountCodeList")
        If begin = -1 Then
            DoError(NBXError.NBXERROR_NBXBADRESPONSE)
            Return NBXError.NBXERROR_NBXBADRESPONSE
        End If

        begin = theString.IndexOf("<OPTION value", begin)
        If begin = -1 Then
            DoError(NBXError.NBXERROR_NORECORDS)
            Return NBXError.NBXERROR_NORECORDS
        End If

        ' The options run from the first "<OPTION value" to "</SELECT>".
        ptr = theString.IndexOf("</SELECT>", begin)
        theString = theString.Substring(begin, ptr - begin)
        theString = theString.Replace("&nbsp;", " ")
        ' &iexcl; separates the columns of each option, so it becomes Chr(3) for Split; &nbsp;
        ' becomes a plain space that Trim later removes.
        theString = theString.Replace("&iexcl;", Chr(&H3))
        ' Dropping the leading "<" stops Split from producing an empty first piece, so each option
        ' gets exactly one slot.
        theString = theString.Substring(1, theString.Length - 1)

        theArray = theString.Split("<")
        ReDim theAccountCodes(theArray.GetUpperBound(0))
        Dim ctr As Integer = 0
        For Each accountCode In theArray
            ' Piece 0 holds the markup up to ">" followed by the code. Pieces 1 to 3 are the name,
            ' the description and the public column, which counts as public only when it reads
            ' "yes" in any letter case.
            theArray2 = accountCode.Split(Chr(&H3))
            tempValue = theArray2(0).IndexOf(">") + 1
            With theAccountCodes(ctr)
                .Code = theArray2(0).Substring(tempValue, theArray2(0).Length - tempValue).Trim
                .Name = theArray2(1).Trim
                .Description = theArray2(2).Trim
                If theArray2(3).ToLower.Trim = "yes" Then
                    .isPublic = True
                Else
                    .isPublic = False
                End If
            End With
            ctr += 1
        Next

        lastError = NBXError.NBXERROR_OK
        Return NBXError.NBXERROR_OK


    End Function

    ''' <summary>
    ''' Changing the address or a password affects only later requests; data already fetched is
    ''' kept.
    ''' </summary>
    Public Property Address()
        Get
            Return nbxAddress
        End Get
        Set(ByVal value)
            nbxAddress = value
        End Set
    End Property

    Public Property AdminPassword()
        Get
            Return nbxAdminPass
        End Get
        Set(ByVal value)
            nbxAdminPass = value
        End Set
    End Property

    Public Property BillingPassword()
        Get
            Return nbxBillingPass
        End Get
        Set(ByVal value)
            nbxBillingPass = value
        End Set
    End Property

    ''' <summary>
    ''' Returns length characters starting frontSkip characters after the first startString. A chunk
    ''' containing a double quote has the quote removed and a "0" added in front, so a one-digit
    ''' value read as 5" becomes "05". Nothing for either text gives an empty string.
    ''' </summary>
    Private Function extractValue(ByVal haystack As String, ByVal startString As String, ByVal frontSkip As Integer, ByVal length As Integer) As String
        extractValue = String.Empty
        If (haystack Is Nothing) OrElse (startString Is Nothing) Then
            Return extractValue
        End If
        extractValue = haystack.Substring(haystack.IndexOf(startString) + frontSkip, length)
        If extractValue.Contains(Chr(&H22)) Then
            extractValue = "0" & extractValue.Replace(Chr(&H22), "")
        End If
    End Function

    ''' <summary>
    ''' Reads and sets the NBX clock through the date and time page. Without the address or admin
    ''' password the getter returns Nothing (DateTime.MinValue) and the setter does nothing.
    ''' Download failures set lastError without raising Status.
    ''' </summary>
    Public Property Time() As DateTime
        Get
            If nbxAddress = "" Or nbxAdminPass = "" Then
                Return Nothing
            End If
            Dim theString As String, lookvar As Integer
            Dim tempVar As String

            Try
                Dim theClient As New System.Net.WebClient
                Dim theAddress As String
                theClient.Credentials = New Net.NetworkCredential("administrator", nbxAdminPass)
                theAddress = "http://" & nbxAddress & "/sec_cont/system/datetime.htm"
                theString = theClient.DownloadString(theAddress)

            Catch
                lastError = NBXError.NBXERROR_NBXBADRESPONSE
                Return Nothing
            End Try

            ' Each offset skips from a field name to its value in the page markup; the text built
            ' has the form yyyy/MM/dd hh:mm followed by the AM or PM text.
            tempVar = extractValue(theString, "NAME=Year", 40, 4) & "/"
            tempVar &= extractValue(theString, "NAME=Month", 41, 2) & "/"
            tempVar &= extractValue(theString, "NAME=Day", 39, 2) & " "
            tempVar &= extractValue(theString, "NAME=Hour", 42, 2) & ":"
            tempVar &= extractValue(theString, "NAME=Minute", 42, 2) & " "
            ' The two characters 9 after SELECTED in the ampm list are used as the designator for
            ' the tt pattern.
            lookvar = theString.IndexOf("NAME=ampm")
            lookvar = theString.IndexOf("SELECTED", lookvar) + 9
            tempVar = tempVar & theString.Substring(lookvar, 2)

            Return DateTime.ParseExact(tempVar, "yyyy/MM/dd hh:mm tt", New System.Globalization.CultureInfo("en-US", True))

        End Get
        Set(ByVal value As DateTime)
            If nbxAddress = "" Or nbxAdminPass = "" Then
                Exit Property
            End If
            Try
                Dim theString As String, theTZString, isAm As String
                Dim theClient As New System.Net.WebClient
                theClient.Credentials = New Net.NetworkCredential("administrator", nbxAdminPass)
                Dim theAddress As String
                Dim lookvar As Integer
                Dim DSTString As String
                ' Hours 0 to 11 select the first ampm option, and hours 12 to 23 the second.
                If value.Hour < 12 Then
                    isAm = "Option1"
                Else
                    isAm = "Option2"
                End If
                theAddress = "http://" & nbxAddress & "/sec_cont/system/datetime.htm"
                ' The current page is read first so the submit can send back the selected time
                ' zone and daylight-saving setting unchanged.
                theString = theClient.DownloadString(theAddress)

                lookvar = theString.IndexOf("NAME=TimeZone")
                ' The time zone value is the 8 characters starting 9 before SELECTED, trimmed.
                lookvar = theString.IndexOf("SELECTED", lookvar) - 9
                theTZString = theString.Substring(lookvar, 8).Trim


                lookvar = theString.IndexOf("NAME=DaylightSavings") + 21
                ' The character 21 after the field name decides whether DaylightSavings=on is
                ' sent; any other character leaves it off.
                If theString.Substring(lookvar, 1) = "C" Then
                    DSTString = "&DaylightSavings=on"
                Else
                    DSTString = String.Empty
                End If


                ' value.ToString("%h") gives the 12-hour hour without padding, so 13:05 sends
                ' Hour=1, Minute=5 and ampm=Option2. The Ok.x and Ok.y pair is what an image
                ' submit button adds to a query.
                theAddress = "http://" & nbxAddress & "/sec_cont/system/datetime.htm?Month=" & value.Month & "&Day=" & value.Day & "&Year=" & value.Year & "&Hour=" & value.ToString("%h") & "&Minute=" & value.Minute & "&ampm=" & isAm & "&TimeZone=" & theTZString & DSTString & "&Ok.x=54&Ok.y=10"
                theString = theClient.DownloadString(theAddress)
            Catch
                lastError = NBXError.NBXERROR_NBXBADRESPONSE
            End Try

        End Set
    End Property


    ''' <summary>
    ''' Returns the stored array itself, which holds the records of the last fetch, merge or
    ''' restore.
    ''' </summary>
    Public ReadOnly Property CallData()
        Get

            Return theCallData

        End Get
    End Property

    ''' <summary>
    ''' Untyped, so the NBXError comes back boxed as Object.
    ''' </summary>
    Public ReadOnly Property GetLastError()
        Get
            Return lastError
        End Get
    End Property

    Public ReadOnly Property AccountCodes() As AccountCodeType()
        Get
            Return theAccountCodes
        End Get
    End Property

    Public ReadOnly Property Users() As UserType()
        Get
            Return theUsers
        End Get
    End Property

    Public Structure UserType
        Public Extension As String
        Public DeviceName As String
        Public FirstName As String
        Public LastName As String
        Public MACAddr As String
        Public Channel As Integer
        Public BoolForwardVM As Boolean
        Public BoolRcvMaintAlert As Boolean
        Public BoolExcludeDir As Boolean
        Public BoolExcludeAA As Boolean
    End Structure

    ''' <summary>
    ''' Returns the first user whose first name, last name or extension equals the text exactly; no
    ''' match gives a UserType with every field at its default. GetUsers must have filled theUsers
    ''' first.
    ''' </summary>
    Public ReadOnly Property Users(ByVal ExtensionOrName As String) As UserType
        Get
            Dim theUser As UserType
            For Each theUser In theUsers
                If theUser.FirstName = ExtensionOrName Or theUser.LastName = ExtensionOrName Or theUser.Extension = ExtensionOrName Then
                    Return theUser
                End If
            Next
            Return Nothing
        End Get
    End Property


    ''' <summary>
    ''' data is always text; numeric arguments such as counts and percentages are converted
    ''' implicitly.
    ''' </summary>
    Public Event Status(ByVal status As NBXStatus, ByVal data As String)
    ''' <summary>
    ''' Uses the same scraping as GetAccountCodes, on the UserList select of the users page. Only
    ''' Extension, DeviceName, FirstName and LastName are filled; the other UserType fields keep
    ''' their defaults.
    ''' </summary>
    Public Function GetUsers() As NBXError
        If nbxAdminPass = "" Or nbxAddress = "" Then
            DoError(NBXError.NBXERROR_NEEDMOREINFO)
            Return NBXError.NBXERROR_NEEDMOREINFO
        End If

        Dim begin, ptr As Integer
        Dim theString As String
        Dim tempArray() As String
        Dim tempArray2() As String
        Dim userInfo As String
        Dim theRequest As WebRequest = WebRequest.Create("http://" & nbxAddress & "/sec_cont/users/users.htm")
        theRequest.Credentials = New System.Net.NetworkCredential("administrator", nbxAdminPass)
        Dim theResponse As HttpWebResponse
        Try
            theResponse = theRequest.GetResponse
            Dim theStream As Stream = theResponse.GetResponseStream()
            Dim sr As New StreamReader(theStream)
            theString = sr.ReadToEnd()
            sr.Close()
        Catch
            DoError(NBXError.NBXERROR_NBXBADRESPONSE)
            Return NBXError.NBXERROR_NBXBADRESPONSE
        End Try

        begin = theString.IndexOf("name=" & Chr(&H22) & "UserList" & Chr(&H22))
        If begin = -1 Then
            DoError(NBXError.NBXERROR_NBXBADRESPONSE)
            Return NBXError.NBXERROR_NBXBADRESPONSE
        End If
        begin = theString.IndexOf("<OPTION value", begin)
        ptr = theString.IndexOf("</SELECT>", begin)

        theString = theString.Substring(begin, ptr - begin)
        theString = theString.Replace("&nbsp;", " ")
        theString = theString.Replace("&iexcl;", Chr(&H3))
        theString = theString.Substring(1, theString.Length - 1)

        Dim tempObject As Object
        tempArray = theString.Split("<")
        ReDim theUsers(tempArray.GetUpperBound(0))
        Dim ctr As Integer
        ctr = 0
        For Each userInfo In tempArray
            tempArray2 = userInfo.Split(Chr(&H3))
            tempObject = tempArray2(0).IndexOf(">") + 1
            With theUsers(ctr)
                .Extension = tempArray2(0).Substring(tempObject, tempArray2(0).Length - tempObject).Trim
                .DeviceName = tempArray2(1).Trim
                .FirstName = tempArray2(2).Trim
                .LastName = tempArray2(3).Trim
            End With
            ctr += 1
        Next
        lastError = NBXError.NBXERROR_OK
        Return NBXError.NBXERROR_OK
    End Function

    Public Structure SpeedDialType
        Public SpeedDialIndex As String
        Public Number As String
        Public AccountCode As String
        Public Comment As String
    End Structure

    Public ReadOnly Property SpeedDials() As SpeedDialType()
        Get
            Return theSpeedDials
        End Get
    End Property

    ''' <summary>
    ''' Reads the system speed dial list into theSpeedDials in page order.
    ''' </summary>
    Public Function GetSpeedDials() As NBXError
        If nbxAdminPass = "" Or nbxAddress = "" Then
            DoError(NBXError.NBXERROR_NEEDMOREINFO)
            Return NBXError.NBXERROR_NEEDMOREINFO
        End If

        Dim begin, ptr As Integer
        Dim theString As String
        Dim tempArray() As String
        Dim tempArray2() As String
        Dim speedDial As String
        Dim theRequest As WebRequest = WebRequest.Create("http://" & nbxAddress & "/sec_cont/system/sysspd.htm")
        theRequest.Credentials = New System.Net.NetworkCredential("administrator", nbxAdminPass)
        Dim theResponse As HttpWebResponse
        Try
            theResponse = theRequest.GetResponse
            Dim theStream As Stream = theResponse.GetResponseStream()
            Dim sr As StreamReader = New StreamReader(theStream)
            theString = sr.ReadToEnd()
            sr.Close()
        Catch
            DoError(NBXError.NBXERROR_NBXBADRESPONSE)
            Return NBXError.NBXERROR_NBXBADRESPONSE
        End Try

        begin = theString.IndexOf("=SysSpeedDialList")
        If begin = -1 Then
            DoError(NBXError.NBXERROR_NBXBADRESPONSE)
            Return NBXError.NBXERROR_NBXBADRESPONSE
        End If
        begin = theString.IndexOf("<OPTION value", begin)
        ptr = theString.IndexOf("</SELECT>", begin)

        theString = theString.Substring(begin, ptr - begin)
        theString = theString.Replace("&nbsp;", " ")
        ' Here the column separator becomes ";" for Split.
        theString = theString.Replace("&iexcl;", ";")
        theString = theString.Substring(1, theString.Length - 1)

        Dim tempObject As Object
        tempArray = theString.Split("<")
        ' Always 100 slots; slots past the page's entries keep Nothing in every field.
        ReDim theSpeedDials(99)
        Dim ctr As Integer
        ctr = 0
        For Each speedDial In tempArray
            tempArray2 = speedDial.Split(";")
            tempObject = tempArray2(0).IndexOf(">") + 1
            With theSpeedDials(ctr)
                .SpeedDialIndex = tempArray2(0).Substring(tempObject, tempArray2(0).Length - tempObject).Trim
                .Comment = tempArray2(2).Trim
                ' An entry shown as [888]12#345 is split into AccountCode 12 (between "]" and "#")
                ' and Number 345 (after "#"). Other entries keep the trimmed text as Number, with
                ' no account code.
                If tempArray2(1).Contains("[888]") Then
                    .Number = tempArray2(1).Substring(tempArray2(1).IndexOf("#") + 1, tempArray2(1).Length - (tempArray2(1).IndexOf("#") + 1))
                    .AccountCode = tempArray2(1).Substring(tempArray2(1).IndexOf("]") + 1, tempArray2(1).IndexOf("#") - (tempArray2(1).IndexOf("]") + 1))
                Else
                    .Number = tempArray2(1).Trim
                    .AccountCode = ""
                End If
            End With
            ctr += 1
        Next

        lastError = NBXError.NBXERROR_OK
        Return NBXError.NBXERROR_OK

    End Function

    ''' <summary>
    ''' Rewrites all 100 system speed dials in order, one request each: entries with a number are
    ''' modified and empty ones removed. The first failed request returns NBXERROR_NBXBADRESPONSE,
    ''' with earlier entries already changed. A wrong length or missing credentials return
    ''' NBXERROR_NEEDMOREINFO without raising Status.
    ''' </summary>
    Public Function SetSpeedDials(ByVal newSpeedDials() As SpeedDialType) As NBXError
        If nbxAdminPass = "" Or nbxAddress = "" Or newSpeedDials.GetLength(0) <> 100 Then
            Return NBXError.NBXERROR_NEEDMOREINFO
        End If
        Dim speedDial As SpeedDialType
        ' The NBX numbers entries from 100, so array index 0 posts 100 and index 99 posts 199; the
        ' Status value speedDialIndex - 99 counts from 1 to 100.
        Dim speedDialIndex As Integer = 100

        For Each speedDial In newSpeedDials
            Try
                Dim theClient As System.Net.WebClient
                Dim theAddress, returnString As String
                theClient = New System.Net.WebClient
                theClient.Credentials = New System.Net.NetworkCredential("administrator", nbxAdminPass)
                If speedDial.Number <> "" Then
                    theAddress = "http://" & nbxAddress & "/sec_cont/system/sysspd.htm?SysSpeedDialList=" & speedDialIndex & _
                "&NewSpdDialNum=" & speedDial.Number & "&NewAccountCode=" & speedDial.AccountCode & "&SpdDialComment=" & WebUtility.UrlEncode(speedDial.Comment) & "&Modify.x=38&Modify.y=10"
                    ' Number and AccountCode are not URL-encoded, so "#" is escaped here to keep
                    ' it in the query instead of starting a fragment.
                    theAddress = theAddress.Replace("#", "%23")
                Else
                    theAddress = "http://" & nbxAddress & "/sec_cont/system/sysspd.htm?SysSpeedDialList=" & speedDialIndex & _
                "&NewSpdDialNum=&NewAccountCode=&SpdDialComment=&Remove.x=33&Remove.y=10"
                End If
                returnString = theClient.DownloadString(theAddress)
            Catch
                Return NBXError.NBXERROR_NBXBADRESPONSE
            End Try
            RaiseEvent Status(NBXStatus.SPDDIALUPLOADED, speedDialIndex - 99)
            speedDialIndex += 1
        Next
        lastError = NBXError.NBXERROR_OK
        Return NBXError.NBXERROR_OK
    End Function

    ''' <summary>
    ''' Replaces the NBX account codes with newAccountCodes: reads the current list, removes every
    ''' existing code, then adds each new one. All removals happen before any add, so a failure
    ''' partway leaves the NBX holding only part of the new list.
    ''' </summary>
    Public Function UpdateAccountCodes(ByVal newAccountCodes() As AccountCodeType) As NBXError
        If nbxAdminPass = "" Or nbxAddress = "" Or newAccountCodes.GetLength(0) = 0 Then
            Return NBXError.NBXERROR_NEEDMOREINFO
        End If
        Dim theResult As NBXError = GetAccountCodes()
        If theResult = NBXError.NBXERROR_OK Or theResult = NBXError.NBXERROR_NORECORDS Then

            If theResult = NBXError.NBXERROR_OK Then
                Dim newCode As AccountCodeType
                For Each newCode In theAccountCodes
                    Try
                        Dim theClient As System.Net.WebClient
                        Dim theAddress, returnString As String
                        theClient = New System.Net.WebClient
                        theClient.Credentials = New System.Net.NetworkCredential("administrator", nbxAdminPass)
                        theAddress = "http://" & nbxAddress & "/sec_cont/users/remvcode.htm?szAccountCode=" & newCode.Code & "&RemoveAccountCode.x=44&RemoveAccountCode.y=18"
                        returnString = theClient.DownloadString(theAddress)
                    Catch
                        Return NBXError.NBXERROR_NBXBADRESPONSE
                    End Try
                Next
            End If

            ' From here theAccountCodes mirrors what is being sent, not a fresh read.
            theAccountCodes = newAccountCodes.Clone

            Dim accountCode As AccountCodeType, ispublic As String
            Dim x As Integer
            For Each accountCode In theAccountCodes
                If accountCode.isPublic Then
                    ispublic = "&IsPublic=on"
                Else
                    ispublic = ""
                End If
                Try
                    Dim theClient As System.Net.WebClient
                    Dim theAddress, returnString As String
                    theClient = New System.Net.WebClient
                    theClient.Credentials = New System.Net.NetworkCredential("administrator", nbxAdminPass)
                    theAddress = "http://" & nbxAddress & "/sec_cont/users/addcode.htm?AccountCode=" & accountCode.Code & "&AccountName=" & WebUtility.UrlEncode(accountCode.Name) & "&Description=" & WebUtility.UrlEncode(accountCode.Description) & ispublic & "&Ok.x=40&Ok.y=0"
                    returnString = theClient.DownloadString(theAddress)
                Catch
                    Return NBXError.NBXERROR_NBXBADRESPONSE
                End Try
                x += 1
                ' Percent done, passed to Status as text; after the first of 4 codes it is 25.
                RaiseEvent Status(NBXStatus.ACCTCODEUPLOADED, (x / theAccountCodes.GetLength(0)) * 100)
            Next

        Else

            ' Any other result from the first read is answered by reading the list again and
            ' returning that result.
            Return GetAccountCodes()

        End If
        lastError = NBXError.NBXERROR_OK
        Return NBXError.NBXERROR_OK
    End Function
    ''' <summary>
    ''' Values count from 0 in this order and reach Status as numbers through DoError, so reordering
    ''' them changes what listeners receive.
    ''' </summary>
    Public Enum NBXError
        NBXERROR_OK
        NBXERROR_BADCREDENTIALS
        NBXERROR_MAILBOXEMPTY
        NBXERROR_NOCONNECT
        NBXERROR_NBXBADRESPONSE
        NBXERROR_NORECORDS
        NBXERROR_NEEDMOREINFO
        NBXERROR_NOTREADY
        NBXERROR_BADPARAMETER
        NBXERROR_WOULDINITIALIZE
        NBXERROR_NOCALLDATA
        NBXERROR_REQFUTUREDATA
    End Enum

    ''' <summary>
    ''' Kinds of Status event. The meaning of the data string depends on the kind: "x_total" for
    ''' MSGNEWMESSAGE, and the saved path for MSGDOWNLOADED.
    ''' </summary>
    Public Enum NBXStatus
        MSGALLDELETED
        MSGDOWNLOADED
        MSGAMOUNT
        MSGMAILBOXEMPTY
        MSGDOWNLOADING
        MSGNEWMESSAGE
        MSGERROR
        ACCTCODEUPLOADED
        SPDDIALUPLOADED
        CALLDATADOWNLOADING
        CALLDATAERROR
        CALLDATAINFUTURE
        CALLDATAREADY

    End Enum

    ''' <summary>
    ''' Stored in the archive file as its number and read from billing field 5 by number, so these
    ''' values must keep 0, 1 and 2 in this order.
    ''' </summary>
    Public Enum CallType
        CALLTYPE_INTERNAL
        CALLTYPE_OUTGOING
        CALLTYPE_INCOMING
    End Enum

    ''' <summary>
    ''' One call record; each field takes one 50-byte slot in the archive file.
    ''' </summary>
    Public Structure CallDataType
        Public theType As CallType
        Public OriginatingExtension As String
        Public OriginatingName As String
        Public startTime As DateTime
        Public secondDuration As Integer
        Public PartyCalled As String
        Public authCode As String
        Public DestinationExtension As String
    End Structure

    ''' <summary>
    ''' Orders boxed CallDataType values by start time for Array.Sort. Equal times compare as equal,
    ''' and Array.Sort may leave such calls in any order.
    ''' </summary>
    Public Class NbxCallComparer
        Implements IComparer
        Public Function Compare(ByVal call1 As Object, ByVal call2 As Object) As Integer Implements System.Collections.IComparer.Compare
            Dim theCall1 As CallDataType = CType(call1, CallDataType)
            Dim theCall2 As CallDataType = CType(call2, CallDataType)
            Return DateTime.Compare(theCall1.startTime, theCall2.startTime)
        End Function
    End Class


    ''' <summary>
    ''' Takes the sender of the first UDP datagram sent to the multicast group as the NBX address;
    ''' the datagram's contents are not used. Only one receive is started, so later answers are
    ''' ignored.
    ''' </summary>
    Public Class NBXFinder
        Private nbxFound As Boolean = False
        Private m_address As String

        ''' <summary>
        ''' The field initializer binds port 2096 as soon as an instance is created, and the port
        ''' stays taken until Close.
        ''' </summary>
        Private theClient As New UdpClient(2096)

        Public Sub New()
            theClient.JoinMulticastGroup(System.Net.IPAddress.Parse("224.0.1.59"))
            Dim RemoteEP As New System.Net.IPEndPoint(0, 0)
            Dim theState As New udpstate
            theState.e = RemoteEP
            theState.u = theClient
            ' Returns at once; ReceiveCallback runs on another thread when a datagram arrives or
            ' the client is closed.
            theClient.BeginReceive(AddressOf ReceiveCallback, theState)

        End Sub

        Private Sub ReceiveCallback(ByVal ar As IAsyncResult)

            Dim RemoteEP As System.Net.IPEndPoint = CType(ar.AsyncState, udpstate).e
            Try
                ' EndReceive fills RemoteEP with the sender; it throws if Close ran first.
                CType(ar.AsyncState, udpstate).u.EndReceive(ar, RemoteEP)
            Catch
                Return 'closed before an NBX answered
            End Try
            ' Leaves the group after the first answer.
            theClient.DropMulticastGroup(System.Net.IPAddress.Parse("224.0.1.59"))
            m_address = RemoteEP.Address.ToString()
            nbxFound = True
            ' Raised on the callback thread, not on the thread that created the finder.
            RaiseEvent FoundNBX(m_address)

        End Sub

        Public Event FoundNBX(ByVal nbxAddress As String)

        ''' <summary>Frees the port, so that the next search can bind it.</summary>
        Public Sub Close()
            theClient.Close()
        End Sub

        ''' <summary>
        ''' Carries the client and the endpoint through BeginReceive to the callback.
        ''' </summary>
        Private Structure udpstate
            Public u As UdpClient
            Public e As System.Net.IPEndPoint
        End Structure

        Public ReadOnly Property Address As String
            Get
                Return m_address
            End Get
        End Property

        ''' <summary>
        ''' Polled by FindNBX, which gives up after about one second.
        ''' </summary>
        Public ReadOnly Property IsAddressFound As Boolean
            Get
                Return nbxFound
            End Get
        End Property

    End Class

End Class
