Imports System.ComponentModel
Imports System.IO
Imports System.Text
Imports System.Windows.Forms

''' <summary>
''' Stand-in for the Windows Media Player ActiveX control (AxWMPLib.AxWindowsMediaPlayer), which
''' can't be had here. It makes no sound: play() raises PlayStateChange 3 (playing), then 8 (media
''' ended) once the media's length has run; stop() raises 1 (stopped). A file it can't read sets
''' Error.Item(0) and raises ErrorEvent. Only the members the program uses are here.
''' </summary>
Public Class AxWindowsMediaPlayer
    Inherits Control
    Implements ISupportInitialize

    Public Event ErrorEvent(ByVal sender As Object, ByVal e As EventArgs)
    Public Event PlayStateChange(ByVal sender As Object, ByVal e As _WMPOCXEvents_PlayStateChangeEvent)

    ''' <summary>
    ''' Ends the media after its length, or raises ErrorEvent just after play() returns, as the
    ''' control's own events arrive after the call.
    ''' </summary>
    Private WithEvents endTimer As New Timer
    Private failed As Boolean
    Private theControls As PlayerControls
    Private theSettings As New PlayerSettings
    Private theError As New PlayerError

    Public Sub New()
        theControls = New PlayerControls(Me)
    End Sub

    Public Property OcxState() As AxHost.State
    Public Property URL() As String = String.Empty

    Public ReadOnly Property Ctlcontrols() As PlayerControls
        Get
            Return theControls
        End Get
    End Property

    Public ReadOnly Property settings() As PlayerSettings
        Get
            Return theSettings
        End Get
    End Property

    Public ReadOnly Property [Error]() As PlayerError
        Get
            Return theError
        End Get
    End Property

    Public Sub BeginInit() Implements ISupportInitialize.BeginInit
    End Sub

    Public Sub EndInit() Implements ISupportInitialize.EndInit
    End Sub

    Friend Sub Play()
        endTimer.Stop()
        Try
            endTimer.Interval = Math.Max(1, CInt(MediaLength(URL) * 1000))
            failed = False
        Catch
            theError.Item(0).errorDescription = "Windows Media Player cannot play the file."
            failed = True
            endTimer.Interval = 1
            endTimer.Start()
            Return
        End Try
        RaiseEvent PlayStateChange(Me, New _WMPOCXEvents_PlayStateChangeEvent(3))
        endTimer.Start()
    End Sub

    Friend Sub [Stop]()
        endTimer.Stop()
        RaiseEvent PlayStateChange(Me, New _WMPOCXEvents_PlayStateChangeEvent(1))
    End Sub

    Private Sub endTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles endTimer.Tick
        endTimer.Stop()
        If failed Then
            RaiseEvent ErrorEvent(Me, EventArgs.Empty)
        Else
            RaiseEvent PlayStateChange(Me, New _WMPOCXEvents_PlayStateChangeEvent(8))
        End If
    End Sub

    ''' <summary>
    ''' Seconds of media: a .wav's from its header (data size over bytes a second), any other
    ''' file's from its size at 128 kbit/s.
    ''' </summary>
    Private Shared Function MediaLength(ByVal path As String) As Double
        Dim data() As Byte = File.ReadAllBytes(path)
        If data.Length < 12 OrElse Encoding.ASCII.GetString(data, 0, 4) <> "RIFF" OrElse Encoding.ASCII.GetString(data, 8, 4) <> "WAVE" Then
            Return data.Length * 8 / 128000
        End If
        Dim byteRate As Integer = 0
        Dim pos As Integer = 12
        Do While pos + 8 <= data.Length
            Dim chunkSize As Integer = BitConverter.ToInt32(data, pos + 4)
            Select Case Encoding.ASCII.GetString(data, pos, 4)
                Case "fmt "
                    byteRate = BitConverter.ToInt32(data, pos + 16)
                Case "data"
                    Return chunkSize / byteRate
            End Select
            pos += 8 + chunkSize + (chunkSize And 1)
        Loop
        Throw New InvalidDataException("No data chunk in " & path)
    End Function
End Class

Public Class PlayerControls
    Private player As AxWindowsMediaPlayer

    Friend Sub New(ByVal owner As AxWindowsMediaPlayer)
        player = owner
    End Sub

    Public Sub play()
        player.Play()
    End Sub

    Public Sub [stop]()
        player.Stop()
    End Sub
End Class

Public Class PlayerSettings
    Public Property volume() As Integer = 50
End Class

Public Class PlayerError
    Private theItem As New PlayerErrorItem

    Public ReadOnly Property Item(ByVal index As Integer) As PlayerErrorItem
        Get
            Return theItem
        End Get
    End Property
End Class

Public Class PlayerErrorItem
    Public Property errorDescription() As String = String.Empty
End Class

Public Class _WMPOCXEvents_PlayStateChangeEvent
    Public newState As Integer

    Public Sub New(ByVal newState As Integer)
        Me.newState = newState
    End Sub
End Class
