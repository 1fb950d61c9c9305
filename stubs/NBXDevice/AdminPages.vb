Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Text

''' <summary>
''' The stand-in's web administration on port 80, laid out as SollaRio's NBX reads the NBX's own
''' pages. The /sec_cont/ pages ask for HTTP Basic authentication as "administrator" with the admin
''' password; billing.txt takes the billing password in its query. Its state lives in the data
''' folder: nbx.ini (serial, adminpassword, billingpassword, timezone, daylightsavings and the
''' clock's offset), calls.txt (call records, one billing line each), and users.txt,
''' accountcodes.txt and speeddials.txt (fields separated by tabs).
''' </summary>
Module AdminPages
    Private Const CallsVersionLine As String = ":VERSION=NBX-CDR-R6.0.14" & vbCrLf
    Private ReadOnly TimeZones() As String = {"GMT-1000", "GMT-0900", "GMT-0800", "GMT-0700", "GMT-0600", "GMT-0500", "GMT-0400", "GMT+0000", "GMT+0100"}

    Sub Start(ByVal address As IPAddress)
        Dim web As New HttpListener
        web.Prefixes.Add("http://" & address.ToString & ":80/")
        web.Start()
        Dim worker As New Threading.Thread(Sub()
                                               Do
                                                   Dim context As HttpListenerContext = web.GetContext()
                                                   SyncLock StateLock
                                                       Answer(context)
                                                   End SyncLock
                                               Loop
                                           End Sub)
        worker.IsBackground = True
        worker.Start()
    End Sub

    Private Sub Answer(ByVal context As HttpListenerContext)
        Dim request As HttpListenerRequest = context.Request
        Dim query As Specialized.NameValueCollection = request.QueryString
        Dim page As String = Nothing
        context.Response.StatusCode = 404
        If request.Url.AbsolutePath = "/htfs0/billing.txt" Then
            page = Billing(request.Url.Query.TrimStart("?"c).Split(","c))
            If page Is Nothing Then context.Response.StatusCode = 403
        ElseIf request.Url.AbsolutePath.StartsWith("/sec_cont/") AndAlso Not IsAdministrator(request.Headers("Authorization")) Then
            context.Response.StatusCode = 401
            context.Response.AddHeader("WWW-Authenticate", "Basic realm=""NBX""")
        Else
            Select Case request.Url.AbsolutePath
                Case "/sec_cont/system/sysset.htm"
                    page = "<HTML><BODY><TABLE><TR><TD><FONT SIZE=-1>Serial #</FONT></TD><TD><FONT SIZE=-1>" & Setting("serial", "") & "</FONT></TD></TR></TABLE></BODY></HTML>"
                Case "/sec_cont/users/users.htm"
                    page = OptionList("name=""UserList""", Rows("users.txt"))
                Case "/sec_cont/users/addcode.htm", "/sec_cont/users/remvcode.htm", "/sec_cont/users/actcodes.htm"
                    Dim codes As List(Of String()) = Rows("accountcodes.txt")
                    If request.Url.AbsolutePath.Contains("remvcode") Then
                        codes.RemoveAll(Function(code) code(0) = query("szAccountCode"))
                        WriteRows("accountcodes.txt", codes)
                    ElseIf request.Url.AbsolutePath.Contains("addcode") Then
                        codes.Add(New String() {query("AccountCode"), query("AccountName"), query("Description"), If(query("IsPublic") = "on", "Yes", "No")})
                        WriteRows("accountcodes.txt", codes)
                    End If
                    page = OptionList("name=AccountCodeList", codes)
                Case "/sec_cont/system/sysspd.htm"
                    page = SpeedDials(query)
                Case "/sec_cont/system/datetime.htm"
                    page = Clock(query)
            End Select
        End If
        If page IsNot Nothing Then context.Response.StatusCode = 200
        Dim bytes() As Byte = Encoding.ASCII.GetBytes(If(page, ""))
        context.Response.ContentLength64 = bytes.Length
        context.Response.OutputStream.Write(bytes, 0, bytes.Length)
        context.Response.Close()
    End Sub

    ''' <summary>
    ''' Checks the Basic credentials here rather than through HttpListener's own challenge, which under
    ''' Mono can stop the listener for good when the retry arrives on a new connection.
    ''' </summary>
    Private Function IsAdministrator(ByVal authorization As String) As Boolean
        If authorization Is Nothing OrElse Not authorization.StartsWith("Basic ", StringComparison.OrdinalIgnoreCase) Then Return False
        Dim credentials As String = Encoding.ASCII.GetString(Convert.FromBase64String(authorization.Substring(6).Trim))
        Return credentials = "administrator:" & Setting("adminpassword", "")
    End Function

    ''' <summary>
    ''' billing.txt?billing,PASSWORD,YYYY,MM,DD: a version line, then the call records of that date
    ''' and after, each line ending in CR LF; Nothing for a wrong password.
    ''' </summary>
    Private Function Billing(ByVal args() As String) As String
        If args.Length < 5 OrElse args(1) <> Setting("billingpassword", "") Then Return Nothing
        Dim from As New Date(CInt(args(2)), CInt(args(3)), CInt(args(4)))
        Dim page As New StringBuilder(CallsVersionLine)
        Dim file As String = Path.Combine(DataFolder, "calls.txt")
        If IO.File.Exists(file) Then
            For Each line As String In IO.File.ReadAllLines(file)
                Dim day As String = line.Split(","c)(0).Replace("""", "").Replace("@", "")
                If line <> "" AndAlso Date.ParseExact(day, "yyyy/MM/dd", CultureInfo.InvariantCulture) >= from Then page.Append(line & vbCrLf)
            Next
        End If
        Return page.ToString
    End Function

    ''' <summary>A SELECT list whose options show their fields separated by &amp;iexcl;.</summary>
    Private Function OptionList(ByVal selectName As String, ByVal rows As List(Of String())) As String
        Dim page As New StringBuilder("<HTML><BODY><FORM><SELECT " & selectName & " SIZE=10>" & vbCrLf)
        For Each row As String() In rows
            page.Append("<OPTION value=" & row(0) & ">" & String.Join("&iexcl;", row) & vbCrLf)
        Next
        Return page.Append("</SELECT></FORM></BODY></HTML>").ToString
    End Function

    ''' <summary>The hundred system speed dials, 100 to 199; Modify sets one, Remove clears it.</summary>
    Private Function SpeedDials(ByVal query As Specialized.NameValueCollection) As String
        Dim dials As New Dictionary(Of String, String())
        For Each row As String() In Rows("speeddials.txt")
            dials(row(0)) = row
        Next
        If query("Modify.x") IsNot Nothing Then dials(query("SysSpeedDialList")) = New String() {query("SysSpeedDialList"), query("NewSpdDialNum"), query("NewAccountCode"), query("SpdDialComment")}
        If query("Remove.x") IsNot Nothing Then dials.Remove(query("SysSpeedDialList"))
        If query("Modify.x") IsNot Nothing Or query("Remove.x") IsNot Nothing Then WriteRows("speeddials.txt", New List(Of String())(dials.Values))
        Dim shown As New List(Of String())
        For index As Integer = 100 To 199
            Dim dial() As String = Nothing
            If Not dials.TryGetValue(CStr(index), dial) Then dial = New String() {CStr(index), "", "", ""}
            shown.Add(New String() {dial(0), If(dial(2) <> "", "[888]" & dial(2) & "#" & dial(1), dial(1)), dial(3)})
        Next
        Return OptionList("NAME=SysSpeedDialList", shown)
    End Function

    ''' <summary>
    ''' The device's clock: its date and time (12-hour), time zone and daylight saving. A request
    ''' with Ok.x sets them, with an hour of 1 to 12 as the form shows it; the clock then runs on
    ''' from the time set.
    ''' </summary>
    Private Function Clock(ByVal query As Specialized.NameValueCollection) As String
        If query("Ok.x") IsNot Nothing AndAlso CInt(query("Hour")) >= 1 AndAlso CInt(query("Hour")) <= 12 Then
            SetSetting("timezone", query("TimeZone").Replace(" ", "+"))
            SetSetting("daylightsavings", If(query("DaylightSavings") = "on", "on", "off"))
            Dim hour As Integer = CInt(query("Hour")) Mod 12 + If(query("ampm") = "Option2", 12, 0)
            Dim wanted As New Date(CInt(query("Year")), CInt(query("Month")), CInt(query("Day")), hour, CInt(query("Minute")), 0)
            SetSetting("clockoffset", CStr(Math.Ceiling((wanted - Date.UtcNow.Add(ZoneOffset())).TotalSeconds)))
        End If
        Dim now As Date = Date.UtcNow.Add(ZoneOffset()).AddSeconds(CLng(Setting("clockoffset", "0")))
        Dim page As New StringBuilder("<HTML><BODY><FORM>" & vbCrLf)
        page.Append(TextField("Month", now.Month, 41) & TextField("Day", now.Day, 39) & TextField("Year", now.Year, 40))
        page.Append(TextField("Hour", If(now.Hour Mod 12 = 0, 12, now.Hour Mod 12), 42) & TextField("Minute", now.Minute, 42))
        page.Append("<SELECT NAME=ampm><OPTION VALUE=Option1" & If(now.Hour < 12, " SELECTED", "") & ">AM<OPTION VALUE=Option2" & If(now.Hour >= 12, " SELECTED", "") & ">PM</SELECT>" & vbCrLf)
        page.Append("<SELECT NAME=TimeZone>")
        Dim current As String = Setting("timezone", DefaultTimeZone)
        For Each zone As String In TimeZones
            page.Append("<OPTION VALUE=" & zone & If(zone = current, " SELECTED", "") & ">" & zone)
        Next
        page.Append("</SELECT>" & vbCrLf & "<INPUT TYPE=CHECKBOX NAME=DaylightSavings " & If(Setting("daylightsavings", "off") = "on", "CHECKED", "") & ">" & vbCrLf)
        Return page.Append("</FORM></BODY></HTML>").ToString
    End Function

    ''' <summary>A text field whose value starts this many characters after its NAME=.</summary>
    Private Function TextField(ByVal name As String, ByVal value As Integer, ByVal valueOffset As Integer) As String
        Dim attributes As String = (" MAXLENGTH=" & If(name = "Year", 4, 2)).PadRight(valueOffset - ("NAME=" & name & "VALUE=""").Length)
        Return "<INPUT TYPE=TEXT NAME=" & name & attributes & "VALUE=""" & value & """>" & vbCrLf
    End Function

    Private Function Rows(ByVal fileName As String) As List(Of String())
        Dim all As New List(Of String())
        Dim file As String = Path.Combine(DataFolder, fileName)
        If IO.File.Exists(file) Then
            For Each line As String In IO.File.ReadAllLines(file)
                If line <> "" Then all.Add(line.Split(ControlChars.Tab))
            Next
        End If
        Return all
    End Function

    Private Sub WriteRows(ByVal fileName As String, ByVal all As List(Of String()))
        IO.File.WriteAllLines(Path.Combine(DataFolder, fileName), all.ConvertAll(Function(row) String.Join(ControlChars.Tab, row)).ToArray)
    End Sub
End Module
