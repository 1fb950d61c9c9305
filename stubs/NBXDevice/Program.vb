Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

''' <summary>
''' Stand-in for an NBX phone system, which can't be had here: its IMAP voicemail service on port
''' 143, and its web administration on port 80 (AdminPages), in the dialect that SollaRio's NBX
''' and IMAPMailBox read. It holds its state in a data folder: per mailbox,
''' data\mailboxes\NUMBER\password and the voice messages as .wav files.
''' Usage: NBXDevice.exe DATAFOLDER [ADDRESS]   (ADDRESS defaults to 127.0.0.1)
''' </summary>
Module Program
    Public DataFolder As String
    ''' <summary>Every session takes this lock for each command, so the folder changes one at a time.</summary>
    Public ReadOnly StateLock As New Object
    Public Const DefaultTimeZone As String = "GMT-0500"

    Function Main(ByVal args() As String) As Integer
        If args.Length < 1 Then
            Console.Error.WriteLine("usage: NBXDevice.exe DATAFOLDER [ADDRESS]")
            Return 2
        End If
        DataFolder = Path.GetFullPath(args(0))
        Directory.CreateDirectory(DataFolder)
        Dim address As IPAddress = IPAddress.Parse(If(args.Length > 1, args(1), "127.0.0.1"))
        Dim imap As New TcpListener(address, 143)
        imap.Start()
        AdminPages.Start(address)
        Console.WriteLine("NBX stand-in listening on " & address.ToString & " (IMAP 143, web administration 80), data in " & DataFolder)
        Do
            Dim client As TcpClient = imap.AcceptTcpClient()
            Dim session As New ImapSession(client)
            Dim worker As New Thread(AddressOf session.Run)
            worker.IsBackground = True
            worker.Start()
        Loop
    End Function

    ''' <summary>
    ''' A setting of the device from data\nbx.ini (lines of name=value), or its default.
    ''' </summary>
    Function Setting(ByVal name As String, ByVal defaultValue As String) As String
        Dim file As String = Path.Combine(DataFolder, "nbx.ini")
        If IO.File.Exists(file) Then
            For Each line As String In IO.File.ReadAllLines(file)
                If line.StartsWith(name & "=") Then Return line.Substring(name.Length + 1)
            Next
        End If
        Return defaultValue
    End Function

    Sub SetSetting(ByVal name As String, ByVal value As String)
        Dim file As String = Path.Combine(DataFolder, "nbx.ini")
        Dim lines As New List(Of String)
        If IO.File.Exists(file) Then lines.AddRange(IO.File.ReadAllLines(file))
        lines.RemoveAll(Function(line) line.StartsWith(name & "="))
        lines.Add(name & "=" & value)
        IO.File.WriteAllLines(file, lines)
    End Sub

    ''' <summary>
    ''' The offset of the device's clock from UTC: its time zone (timezone=GMT-0500 by default), an
    ''' hour more with daylight saving on.
    ''' </summary>
    Function ZoneOffset() As TimeSpan
        Dim zone As String = Setting("timezone", DefaultTimeZone)
        Dim minutes As Integer = CInt(zone.Substring(4, 2)) * 60 + CInt(zone.Substring(6, 2))
        If zone(3) = "-"c Then minutes = -minutes
        If Setting("daylightsavings", "off") = "on" Then minutes += 60
        Return TimeSpan.FromMinutes(minutes)
    End Function
End Module
