Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.IO

''' <summary>
''' Class that manages connecting to a server through telnet and executing commands via the
''' simple Send method.
''' </summary>
''' <remarks></remarks>
Public Class Telnet : Implements IDisposable
    Private endpoint As IPEndPoint 'The endpoint represents a combination of an address and the port number
    Private tcpClient As TcpClient 'TCP/IP client object used to setup the connection
    Private tcpStream As NetworkStream 'Stream used to send data to and from the connected server
    Private thePort As Integer 'The port of the connection
    Private theServerString As String 'The name or ip address of the server the client is connecting to
    Private doEcho As Boolean 'Negotiation variable
    Private connectionTimeout As Integer 'Number of seconds to wait before a connection timeout
    Private useEnter As Boolean 'Flag to add an enter to the end of every Send
    Private goDebug As Boolean 'Debugging flag that will write all responses to the console as details of the connection
    Private timedOut As Boolean 'Flag set to true when the connection times out.  You must explicitly reconnect.
    Private valid As Boolean 'Flage set to true when the connection could be made
    Private lastResponse As String 'Stores the last response from the server
    Private doProgress As Boolean 'Flag to capture the progress of this telnet session

    ' telnet character definitions
    Private Const tlntIAC As Byte = 255
    ''' <summary>
    ''' DONT (254) and SB (250) have no constants and appear below as literals.
    ''' </summary>
    Private Const tlntDO As Byte = 253
    Private Const tlntWILL As Byte = 251
    Private Const tlntWONT As Byte = 252
    Private Const tlntAUTHENTICATION As Byte = 37
    Private Const tlntSGA As Byte = 3
    Private Const tlntECHO As Byte = 1
    Private Const tlntXDISPLOC As Byte = 37
    Private Const tlntSE As Byte = 240

    ''' <summary>
    ''' WaitFor raises this with a positive running count every 2000 bytes and with the negated
    ''' total when the expected text is found.
    ''' </summary>
    Public Event progress(ByVal downloaded As Long) 'Raised when data is progresssively downloaded

    'Dispose by shutting down the connection
    Public Sub Dispose() Implements IDisposable.Dispose
        ' valid is cleared before closing, so a second Dispose does nothing; Close(1000) waits up
        ' to 1000 ms for pending data to go out.
        If valid Then
            valid = False
            tcpStream.Close(1000)
            tcpClient.Close()
        End If
    End Sub

    ''' <summary>
    ''' Create a new Telnet connection to the specified server on the specified port and, if
    ''' desired, dump all input and output to the console.  If server isn't specified the connection
    ''' will fail.
    ''' </summary>
    ''' <param name="server">The domain name or ip address of the telnet server to connect to</param>
    ''' <param name="port">The port address on the server you wish to connect to.  Default is 23</param>
    ''' <param name="doDebug">If set to true, any debugging information will be printed to the console</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal server As String, Optional ByVal port As Integer = 23, Optional ByVal doDebug As Boolean = False)
        Dim errorSocket As Exception 'If the socket doesn't connect, log the error here
        Dim buffByte(256) As Byte 'Buffer for incoming data
        Dim theString As String = String.Empty 'Temp holder for data
        Dim hostEntry As IPHostEntry = Nothing 'After run through resolver, holds the servers ip,s

        valid = False
        timedOut = False
        ' Set through the property, which ignores values of 0 or less, so this 45 also becomes the
        ' floor a caller cannot go below by passing zero.
        Timeout = 45
        thePort = port
        theServerString = server
        doEcho = False
        useEnter = True
        doProgress = False

        goDebug = doDebug

        ' A blank server leaves valid False, and every public method then returns False or does
        ' nothing; a Nothing server throws here.
        Select Case server.Trim(" ")
            Case ""
                valid = False
                Exit Sub
        End Select

        'Try and connect and if it fails, exit
        Try
            ' Resolves the name and connects synchronously; any failure is swallowed and valid
            ' stays False.
            tcpClient = New TcpClient(server, port)
        Catch errorSocket
            'If it's not connected, exit
            Exit Sub
        End Try

        'Setup the stream to write to the server and read from it
        tcpStream = tcpClient.GetStream
        ' valid is set only once the stream exists, and every other method tests it before
        ' touching tcpStream.
        valid = True

    End Sub

    ''' <summary>
    ''' Negotiate is called to set the terms with the server for reasons know only to the server
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Negotiate()
        If Not valid Then Exit Sub
        Dim cmd As Byte
        Dim opt As Byte

        ' WaitFor has already consumed the IAC byte. readch returns Chr(0) when nothing is
        ' buffered, so a sequence that has not fully arrived reads as 0.
        cmd = Asc(readch())
        ' IAC SE closes a subnegotiation and carries no option byte.
        If (cmd = tlntSE) Then Return
        opt = Asc(readch())
        debugPrint(Str(cmd) & " " & Str(opt) & vbCrLf)

        Select Case opt
            Case 0
                If (cmd = tlntWILL) Then
                    debugPrint("IAC DONT BINARY" & vbCrLf)
                    sendstr(Chr(tlntIAC) & Chr(254) & Chr(0))
                ElseIf (cmd = tlntDO) Then
                    debugPrint("IAC WONT BINARY" & vbCrLf)
                    sendstr(Chr(tlntIAC) & Chr(tlntWONT) & Chr(0))
                    doEcho = False
                End If

            Case tlntECHO
                If (cmd = tlntWILL) Then
                    debugPrint("IAC DONT ECHO" & vbCrLf)
                    sendstr(Chr(tlntIAC) & Chr(254) & Chr(tlntECHO))
                ElseIf (cmd = tlntWONT) Then
                    sendstr(Chr(tlntIAC) & Chr(254) & Chr(tlntECHO))
                    doEcho = True
                ElseIf (cmd = tlntDO) Then
                    sendstr(Chr(tlntIAC) & Chr(tlntWILL) & Chr(tlntECHO))
                    doEcho = False
                End If

            ' A DO SGA is answered with WILL SGA, any other command with DO SGA.
            Case tlntSGA
                debugPrint(If(cmd = tlntDO, "IAC WILL SGA", "IAC DO SGA"))
                sendstr(Chr(tlntIAC) & Chr(If(cmd = tlntDO, tlntWILL, tlntDO)) & Chr(tlntSGA))

            Case 32
                'if we receive a termspeed we tell them we don’t know how to.
                debugPrint("IAC WONT TERMSPEED")
                sendstr(Chr(tlntIAC) & Chr(tlntWONT) & Chr(32))

            Case 35
                'if we receive an xdisplay location we tell them we don’t know.
                debugPrint("IAC WONT XDISPLOC")
                sendstr(Chr(tlntIAC) & Chr(tlntWONT) & Chr(35))

            Case 33
                'if we received and environment variable we tell them we don’t
                'know how to deal with it. this seems embarrassing.
                sendstr(Chr(tlntIAC) & Chr(tlntWONT) & Chr(33))

            Case 31
                'if we received a negotiate about window size we tell them we don’t
                'know about them.
                If cmd = 254 Then
                    ' 254 is DONT.
                    debugPrint("IAC WONT NAWS")
                    sendstr(Chr(tlntIAC) & Chr(tlntWONT) & Chr(31))
                Else
                    ' Agrees to NAWS and reports the window at once: width 0x0050 = 80 columns,
                    ' height 0x0019 = 25 rows, each sent as two bytes, high byte first.
                    debugPrint("IAC WILL NAWS SB NAWS 0x00 0x50 0x00 0x19 IAC SE")
                    sendstr(Chr(tlntIAC) & Chr(tlntWILL) & Chr(31) _
                            & Chr(tlntIAC) & Chr(250) & Chr(31) _
                            & Chr(0) & Chr(80) & Chr(0) & Chr(25) _
                            & Chr(tlntIAC) & Chr(tlntSE))
                End If

            Case 38
                'they send this if they are going to encrypt the data.  We don’t know
                'anything about encryption, so we don’t want to know.
                If cmd = tlntWILL Then
                    ' WILL is answered with DONT; "&" is Chr(38).
                    debugPrint("IAC DONT ENCRYPT")
                    sendstr(Chr(tlntIAC) & Chr(254) & "&")
                ElseIf cmd = tlntDO Then
                    debugPrint("IAC WONT ENCRYPT")
                    sendstr(Chr(tlntIAC) & Chr(tlntWONT) & "&")
                End If

            Case 39
                'if we received a negotiation about the new environment we tacitly deny
                'being able to do anything with it.
                debugPrint("IAC WONT NEWENVIRON")
                sendstr(Chr(tlntIAC) & Chr(tlntWONT) & Chr(39))

            Case 36
                'if we received a negotiation about the environment variables we tacitly
                'deny being able to do anything with them.
                debugPrint("IAC WONT NEWENVIRON")
                ' "$" is Chr(36).
                sendstr(Chr(tlntIAC) & Chr(tlntWONT) & "$")

            Case 24
                'if we receive a terminal type request we (finally!) tell them we will
                'send a terminal type (ANSI) all caps are literal.
                If (cmd = tlntDO) Then
                    debugPrint("IAC WILL TERMTYPE")
                    sendstr(Chr(tlntIAC) & Chr(tlntWILL) & Chr(24))
                ElseIf (cmd = 250) Then
                    'when we get the terminal type request we just send the terminal type
                    'any subsequent requests after reply are ignored
                    readch()
                    readch()
                    readch()
                    ' The three readch calls above skip SEND, IAC and SE, the rest of the server's
                    ' IAC SB TERMTYPE SEND IAC SE; the 0 in the reply is IS.
                    sendstr(Chr(tlntIAC) & Chr(250) & (Chr(24) & Chr(0) & "ANSI") & Chr(tlntIAC) & Chr(tlntSE))
                End If

            Case tlntAUTHENTICATION
                'The authentication channel is just as bad.
                If cmd = 250 Then
                    ' 250 is SB; the rest of the server's subnegotiation is not read here and
                    ' reaches WaitFor, where its closing IAC SE is consumed by Negotiate.
                    debugPrint("IAC SB AUTH NULL")
                    sendstr(Chr(tlntIAC) & Chr(250) & Chr(tlntAUTHENTICATION) & Chr(0) & Chr(0) & Chr(0) & Chr(tlntIAC) & Chr(tlntSE))
                ElseIf (cmd = tlntDO) Then
                    debugPrint("IAC WILL AUTH")
                    sendstr(Chr(tlntIAC) & Chr(tlntWILL) & Chr(tlntAUTHENTICATION))
                End If

            Case Else
                'These are negotiations that I don't have a clue about how to negotiate
                'so we'll just refuse them and move on if we receive them
                debugPrint("IAC WONT [UNKNOWN] - " & Str(opt))
                ' Refused with WONT whether the server sent DO, WILL or SB.
                sendstr(Chr(tlntIAC) & Chr(tlntWONT) & Chr(opt))

        End Select
    End Sub

    ''' <summary>
    ''' Sends a strin to the server
    ''' </summary>
    ''' <param name="theString">The string to send to the server</param>
    ''' <remarks></remarks>
    Private Sub sendstr(ByVal theString As String)
        If Not valid Then Exit Sub
        ' GetBytes only sizes the array at one byte per char; the loop then stores each Asc code
        ' so IAC (255) and other bytes above 127 go out as given instead of as "?".
        Dim thePrinter As Byte() = Encoding.ASCII.GetBytes(theString)
        For i As Integer = 0 To theString.Length - 1
            thePrinter(i) = Asc(theString(i))
        Next

        tcpStream.Write(thePrinter, 0, thePrinter.Length)
    End Sub

    ''' <summary>
    ''' Sends a single char to the server
    ''' </summary>
    ''' <param name="theChar">Sends the specified character to the server</param>
    ''' <remarks></remarks>
    Private Sub sendch(ByVal theChar As Char)
        If Not valid Then Exit Sub
        Dim asciiBa(1) As Byte

        asciiBa(0) = Asc(theChar)
        debugPrint(Str(asciiBa(0)))
        tcpStream.WriteByte(asciiBa(0))
    End Sub

    ''' <summary>
    ''' Read a character from the server and return it
    ''' </summary>
    ''' <returns>Returns the next char from the server string (or empty)</returns>
    ''' <remarks></remarks>
    Private Function readch() As Char
        If Not valid Then Exit Function
        Dim asciiBa(1) As Byte
        Dim asciiCode As Integer

        ' Never blocks: with no data, an end of stream (-1) or a zero byte, the result is Chr(0).
        If tcpStream.DataAvailable Then
            asciiCode = tcpStream.ReadByte()
            If asciiCode > 0 Then Return Chr(asciiCode)
            Return Nothing
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Private subroutine to write the string passed to it to the Console.Out if
    ''' this class was instantiated with doDebug as True
    ''' </summary>
    ''' <param name="theString">String to print to the console</param>
    ''' <remarks></remarks>
    Private Sub debugPrint(ByVal theString As String)
        If goDebug Then Console.Write(theString)
    End Sub

    ''' <summary>
    ''' Reads raw text without telnet negotiation, so any IAC sequences end up in lastResponse;
    ''' Encoding.ASCII turns bytes above 127 into "?".
    ''' </summary>
    Public Function WaitForAll(Optional ByVal delay As Integer = 750) As Boolean
        If Not valid Then Return False
        If tcpStream.CanRead Then
            Dim keepReading As Boolean
            Dim myReadBuffer(2048) As Byte
            Dim myCompleteMessage As New StringBuilder()
            Dim numberOfBytesRead As Integer = 0
            Dim totalRead As Integer = 0

            'Incoming message may be larger than the buffer size. 
            Do
                ' Blocks until at least one byte arrives; a closed connection returns 0, and the
                ' loop then ends after one delay.
                numberOfBytesRead = tcpStream.Read(myReadBuffer, 0, myReadBuffer.Length)

                myCompleteMessage.AppendFormat("{0}", Encoding.ASCII.GetString(myReadBuffer, 0, numberOfBytesRead))
                totalRead += numberOfBytesRead
                RaiseEvent progress(totalRead)
                ' Reading stops only after the stream has stayed empty for a full delay, 750 ms by
                ' default.
                If Not tcpStream.DataAvailable Then
                    Threading.Thread.Sleep(delay)
                    keepReading = tcpStream.DataAvailable
                Else
                    keepReading = True
                End If
            Loop While keepReading

            lastResponse = myCompleteMessage.ToString()
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Wait for a response from the server
    ''' </summary>
    ''' <param name="expected">A string containing matching text</param>
    ''' <returns>A boolean indicating success (true) or failure (false)</returns>
    ''' <remarks>Waits for the specified response and returns true if the server sends it
    ''' otherwise it will wait a few seconds and if not received or no data is avilable
    ''' the function returns false.</remarks>
    Public Function WaitFor(ByVal expected As String) As Boolean
        If Not valid Then Return False
        Dim tries As Integer = 0
        Dim numBytes As Long = 0
        Dim theChar As Char

        lastResponse = String.Empty

        ' Timeout counts 750 ms idle sleeps, not seconds: the default 45 ends the wait after about
        ' 34 s without data. Once timedOut is set every later call returns False at once until
        ' HasTimedOut is set to False.
        While tries < Timeout And Not timedOut

            While dataReady()
                ' Any incoming data restarts the idle count, so a server that keeps talking
                ' without the expected text is waited on indefinitely.
                tries = 0
                theChar = readch
                debugPrint(theChar)
                If Asc(theChar) = tlntIAC Then
                    Negotiate()
                Else
                    numBytes = numBytes + 1
                    If (numBytes Mod 2000 = 0) AndAlso doProgress Then RaiseEvent progress(numBytes)
                    lastResponse &= theChar
                End If

                ' Checked after every character, so reading stops right after the match and later
                ' data stays in the stream for the next call; an empty expected string matches on
                ' the first character.
                If lastResponse.Contains(expected) Then
                    If doProgress Then RaiseEvent progress(-numBytes)
                    Return True
                End If
            End While

            Threading.Thread.Sleep(750)
            tries = tries + 1

        End While

        ' Set only when the idle count runs out; a successful match leaves it unchanged.
        timedOut = True
        Return False
    End Function

    ''' <summary>
    ''' Call to see if the connection is still connected
    ''' </summary>
    ''' <returns>A boolean indicating (true) connected or (false) not connected</returns>
    ''' <remarks></remarks>
    Public Function isConnected() As Boolean
        If Not valid Then Return False
        Return tcpStream.CanWrite
    End Function

    ''' <summary>
    ''' Call to see if data is available to be read from the stream
    ''' </summary>
    ''' <returns>A boolean indicating (true) data available or (false) not available</returns>
    ''' <remarks>This function also designed to be used in a loop to negotiate with the server mostly.</remarks>
    Public Function dataReady() As Boolean
        If Not valid Then Return False
        Return tcpStream.DataAvailable
    End Function

    ''' <summary>
    ''' Sends the specified string with or without CRNL depending on the AppendEnter property
    ''' if the connection is open and returns true or false as to success or failure
    ''' </summary>
    ''' <param name="theString">The string to send the server</param>
    ''' <returns>A boolean indicating success or failure</returns>
    ''' <remarks></remarks>
    Public Function Send(ByVal theString As String) As Boolean
        If Not valid Then Return False
        ' The CRLF is added before the connection check, and only when AppendEnter is True.
        If useEnter Then theString = theString & vbCrLf
        If isConnected() Then
            debugPrint(theString)
            sendstr(theString)
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Sends the specified string with or without CRNL depending on the AppendEnter property
    ''' if the connection is open and returns true or false as to success or failure.  If expectPrompt is
    ''' specifed, WaitFor is called with that prompt before the query is sent and if timeouts, the send fails.
    ''' </summary>
    ''' <param name="expectPrompt">A string prompt to be waited for</param>
    ''' <param name="theString">The string to send the server</param>
    ''' <returns>A boolean indicating success (true) or failure (false)</returns>
    ''' <remarks></remarks>
    Public Function Send(ByVal expectPrompt As String, ByVal theString As String) As Boolean
        If Not valid Then Return False
        If useEnter Then theString = theString & vbCrLf
        ' And, not AndAlso, so WaitFor runs and consumes the prompt even when isConnected is
        ' False.
        If isConnected() And WaitFor(expectPrompt) Then
            debugPrint(theString)
            sendstr(theString)
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns a string of the last response received during a WaitFor call
    ''' </summary>
    ''' <returns>An string containing the last response from a WaitFor call</returns>
    ''' <remarks>This will be empty if called after WaitFor is not finished</remarks>
    Public Function GetLastResponse() As String
        ' WaitFor clears this at its start and appends as it reads, so during or after a failed
        ' WaitFor it holds only the partial text; WaitForAll replaces it only once reading ends.
        Return lastResponse
    End Function

    ''' <summary>
    ''' Timeout property gets or sets the number of seconds before this instance will timeout
    ''' when Send or WaitFor operations are initiated
    ''' </summary>
    ''' <value>The number of seconds</value>
    ''' <returns>The number of seconds</returns>
    ''' <remarks></remarks>
    Public Property Timeout() As Integer
        Get
            Return connectionTimeout
        End Get
        Set(ByVal secs As Integer)
            ' Values of 0 or less are ignored and the previous timeout is kept.
            If secs > 0 Then connectionTimeout = secs
        End Set
    End Property

    ''' <summary>
    ''' Boolean property tells the class whether to append CRNL at the end of all send
    ''' strings.
    ''' </summary>
    ''' <value>A boolean value 1 for append, 0 for not</value>
    ''' <returns>A boolean value</returns>
    ''' <remarks>If this property is not explicty set to false, a CRNL will be sent with all
    ''' sendcommands</remarks>
    Public Property AppendEnter() As Boolean
        Get
            Return useEnter
        End Get
        Set(ByVal theVal As Boolean)
            useEnter = theVal
        End Set
    End Property

    ''' <summary>
    ''' Debugging propery to get current value of this instance of the Telnet client.
    ''' Controls whether debug messages are printed to the standard output stream
    ''' </summary>
    ''' <value>A boolean value 1 prints debug information, 0 doesn't print debug information</value>
    ''' <returns>Returns a boolean value which is true for debugging, false if not</returns>
    ''' <remarks></remarks>
    Public Property Debugging() As Boolean
        Get
            Return goDebug
        End Get
        Set(ByVal debugSetting As Boolean)
            goDebug = debugSetting
        End Set
    End Property

    ''' <summary>
    ''' Reports True for a connection that never opened; the Object value is converted to Boolean
    ''' when stored.
    ''' </summary>
    Public Property HasTimedOut() As Object
        Get
            If Not valid Then Return True
            Return timedOut
        End Get
        Set(ByVal value As Object)
            ' Setting False lets WaitFor run again after a timeout; ignored while the connection
            ' is not valid.
            If valid Then timedOut = value
        End Set
    End Property

    ''' <summary>
    ''' When True, WaitFor raises progress; the Object value is converted to Boolean when stored.
    ''' </summary>
    Public Property CaptureProgress() As Object
        Get
            Return doProgress
        End Get
        Set(ByVal value As Object)
            doProgress = value
        End Set
    End Property
End Class
