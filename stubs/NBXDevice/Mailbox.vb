Imports System.IO

''' <summary>
''' A voice message of a mailbox: a .wav file of the mailbox's folder, with its IMAP UID and flags.
''' </summary>
Public Class VoiceMessage
    Public Uid As Integer
    Public FileName As String
    Public Seen As Boolean
    Public Deleted As Boolean
End Class

''' <summary>
''' A voicemail box of the stand-in: data\mailboxes\NUMBER holds its password, its .wav messages,
''' a file "uids" where the device keeps each message's UID and \Seen flag, and, when the box opens
''' read-only, a file "readonly".
''' </summary>
Public Class Mailbox
    Public ReadOnly Number As String
    Public ReadOnly Folder As String
    Public ReadOnly Messages As New List(Of VoiceMessage)
    Private nextUid As Integer

    Private Sub New(ByVal theNumber As String, ByVal theFolder As String)
        Number = theNumber
        Folder = theFolder
    End Sub

    ''' <summary>The mailbox when it exists and the password is its own, else Nothing.</summary>
    Public Shared Function Login(ByVal number As String, ByVal password As String) As Mailbox
        Dim folder As String = Path.Combine(Path.Combine(DataFolder, "mailboxes"), number)
        Dim passwordFile As String = Path.Combine(folder, "password")
        If Not File.Exists(passwordFile) Then Return Nothing
        If File.ReadAllText(passwordFile).Trim <> password Then Return Nothing
        Return New Mailbox(number, folder)
    End Function

    Public ReadOnly Property IsReadOnly() As Boolean
        Get
            Return File.Exists(Path.Combine(Folder, "readonly"))
        End Get
    End Property

    ''' <summary>
    ''' Reads the messages: those already known keep their UIDs and flags, a new .wav file takes
    ''' the next UID, and a file gone from the folder is gone from the box.
    ''' </summary>
    Public Sub Load()
        Dim known As New Dictionary(Of String, VoiceMessage)
        nextUid = 1
        Messages.Clear()
        If File.Exists(UidFile) Then
            For Each line As String In File.ReadAllLines(UidFile)
                Dim fields() As String = line.Split(ControlChars.Tab)
                If fields(0) = "next" Then
                    nextUid = CInt(fields(1))
                Else
                    known(fields(2)) = New VoiceMessage With {.Uid = CInt(fields(0)), .Seen = fields(1) = "1", .FileName = fields(2)}
                End If
            Next
        End If
        Dim files() As String = Directory.GetFiles(Folder, "*.wav")
        Array.Sort(files, StringComparer.Ordinal)
        For Each wav As String In files
            Dim name As String = Path.GetFileName(wav)
            If Not known.ContainsKey(name) Then
                known(name) = New VoiceMessage With {.Uid = nextUid, .FileName = name}
                nextUid += 1
            End If
            Messages.Add(known(name))
        Next
        Messages.Sort(Function(a, b) a.Uid.CompareTo(b.Uid))
        Save()
    End Sub

    Public Sub Save()
        Dim lines As New List(Of String)
        lines.Add("next" & ControlChars.Tab & nextUid)
        For Each message As VoiceMessage In Messages
            lines.Add(message.Uid & ControlChars.Tab & If(message.Seen, "1", "0") & ControlChars.Tab & message.FileName)
        Next
        File.WriteAllLines(UidFile, lines)
    End Sub

    ''' <summary>Deletes the messages flagged \Deleted; returns how many went.</summary>
    Public Function Expunge() As Integer
        Dim gone As List(Of VoiceMessage) = Messages.FindAll(Function(m) m.Deleted)
        For Each message As VoiceMessage In gone
            File.Delete(WavPath(message))
            Messages.Remove(message)
        Next
        Save()
        Return gone.Count
    End Function

    Public Function WavPath(ByVal message As VoiceMessage) As String
        Return Path.Combine(Folder, message.FileName)
    End Function

    Private ReadOnly Property UidFile() As String
        Get
            Return Path.Combine(Folder, "uids")
        End Get
    End Property
End Class
