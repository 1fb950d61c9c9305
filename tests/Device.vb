Imports System.IO

''' <summary>
''' Starts the NBX stand-in (stubs/NBXDevice) as the README says, on its own loopback address and
''' with a data folder of its own, and runs every test in a fresh working folder that holds the
''' program's web pages, as the program's build folder does.
''' </summary>
<SetUpFixture()> Public Class Device
    Public Const Address As String = "127.0.0.31"
    ''' <summary>A loopback address where nothing listens.</summary>
    Public Const DeadAddress As String = "127.0.0.32"
    Public Shared DataFolder As String
    Public Shared WorkFolder As String
    ''' <summary>Where the winmm stand-in writes its line for each call.</summary>
    Public Shared WinmmLog As String
    Private Shared deviceProcess As Process

    <OneTimeSetUp()> Public Sub StartDevice()
        Dim built As String = TestContext.CurrentContext.TestDirectory
        WorkFolder = Path.Combine(Path.GetTempPath(), "nbxohm-tests-" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(WorkFolder)
        For Each page As String In Directory.GetFiles(built)
            If page.EndsWith(".html") Or page.EndsWith(".jpg") Then File.Copy(page, Path.Combine(WorkFolder, Path.GetFileName(page)))
        Next
        Environment.CurrentDirectory = WorkFolder
        WinmmLog = Path.Combine(WorkFolder, "winmm.log")
        Environment.SetEnvironmentVariable("WINMM_STANDIN_LOG", WinmmLog)
        DataFolder = Path.Combine(WorkFolder, "nbx")
        Dim start As New ProcessStartInfo("mono", """" & Path.Combine(built, "NBXDevice.exe") & """ """ & DataFolder & """ " & Address)
        start.UseShellExecute = False
        start.RedirectStandardOutput = True
        deviceProcess = Process.Start(start)
        deviceProcess.StandardOutput.ReadLine()
    End Sub

    <OneTimeTearDown()> Public Sub StopDevice()
        deviceProcess.Kill()
    End Sub

    ''' <summary>Makes a mailbox on the stand-in with these voice messages; returns its folder.</summary>
    Public Shared Function NewMailbox(ByVal number As String, ByVal password As String, ByVal ParamArray messages As Byte()()) As String
        Dim folder As String = Path.Combine(Path.Combine(DataFolder, "mailboxes"), number)
        Directory.CreateDirectory(folder)
        File.WriteAllText(Path.Combine(folder, "password"), password)
        For i As Integer = 0 To messages.Length - 1
            File.WriteAllBytes(Path.Combine(folder, "message" & (i + 1) & ".wav"), messages(i))
        Next
        Return folder
    End Function

    ''' <summary>A .wav of 8000 bytes a second (8 kHz, 8 bit, mono) with these many bytes of sound.</summary>
    Public Shared Function Wav(ByVal dataBytes As Integer, Optional ByVal seed As Integer = 1) As Byte()
        Dim sound(dataBytes - 1) As Byte
        Dim random As New Random(seed)
        random.NextBytes(sound)
        Dim header As New MemoryStream
        Dim writer As New BinaryWriter(header)
        writer.Write(Text.Encoding.ASCII.GetBytes("RIFF"))
        writer.Write(36 + dataBytes)
        writer.Write(Text.Encoding.ASCII.GetBytes("WAVEfmt "))
        writer.Write(16)
        writer.Write(CShort(1))
        writer.Write(CShort(1))
        writer.Write(8000)
        writer.Write(8000)
        writer.Write(CShort(1))
        writer.Write(CShort(8))
        writer.Write(Text.Encoding.ASCII.GetBytes("data"))
        writer.Write(dataBytes)
        writer.Write(sound)
        Return header.ToArray
    End Function

    ''' <summary>A fresh storage folder as the program names one: containing ":" and ending in "\".</summary>
    Public Shared Function NewStore() As String
        Dim store As String = Path.Combine(WorkFolder, "C:" & Guid.NewGuid.ToString("N")) & "\"
        Directory.CreateDirectory(store)
        Return store
    End Function
End Class
