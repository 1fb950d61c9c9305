Imports System.Net
''' <summary>
''' Simple library to download a specified URL as a string asyncronusly
''' </summary>
''' <remarks></remarks>
Public Class URLDownloader

    ''' <summary>
    ''' Completion and progress events arrive through this WebClient, so a second DownloadAsString
    ''' before the first finishes makes DownloadStringAsync throw and return BADPAGE.
    ''' </summary>
    Private WithEvents theWebClient As New WebClient

    Public Event Status(ByVal status As DownloaderResponse, ByVal data As String)

    ''' <summary>
    ''' Status carries the percentage as text with DOWNLOADING, the page text with FINISHED and an
    ''' empty string with ERRORDOWNLOADING.
    ''' </summary>
    Public Enum DownloaderResponse

        BADPAGE

        ERRORDOWNLOADING

        DOWNLOADING

        FINISHED

    End Enum

    ''' <summary>
    ''' Downloads the specified file into a string
    ''' </summary>
    ''' <param name="URL">The URL to download</param>
    ''' <returns>DOWNLOADING once the download has started, else BADPAGE</returns>
    ''' <remarks></remarks>
    Public Function DownloadAsString(ByVal URL As String) As DownloaderResponse
        Try
            ' Only a malformed URL or a busy client is caught here; network failures arrive later
            ' through Status.
            theWebClient.DownloadStringAsync(New System.Uri(URL))
            Return DownloaderResponse.DOWNLOADING
        Catch ex As Exception
            Return DownloaderResponse.BADPAGE
        End Try
    End Function


    Private Sub theWebClient_DownloadProgressChanged(ByVal sender As Object, ByVal e As System.Net.DownloadProgressChangedEventArgs) Handles theWebClient.DownloadProgressChanged
        RaiseEvent Status(DownloaderResponse.DOWNLOADING, e.ProgressPercentage.ToString)
    End Sub

    Private Sub theWebClient_DownloadStringCompleted(ByVal sender As Object, ByVal e As System.Net.DownloadStringCompletedEventArgs) Handles theWebClient.DownloadStringCompleted
        ' e.Result is read only when the download neither failed nor was cancelled, because it
        ' throws otherwise.
        If e.Cancelled = False AndAlso e.Error Is Nothing Then
            RaiseEvent Status(DownloaderResponse.FINISHED, e.Result)
        Else
            RaiseEvent Status(DownloaderResponse.ERRORDOWNLOADING, "")
        End If
    End Sub
End Class
