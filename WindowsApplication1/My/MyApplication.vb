' Catches any exception the rest of the application leaves unhandled and offers to email a report
' of it. If the user agrees, it asks for a description, builds an HTML message with the exception
' text, time, version, OS name and the stored license setting, and sends it over SMTP. Either way,
' the application closes afterwards.
Imports System.Net.Mail

Namespace My
Partial Friend Class MyApplication

    Private Sub MyApplication_UnhandledException(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.UnhandledExceptionEventArgs) Handles Me.UnhandledException
        If MsgBox("We're sorry, but we seem to have encountered a critical error." & vbNewLine & "Would you allow this application to send the developers an email about the error? We will not send any personally identifiable information.", MsgBoxStyle.YesNo + MsgBoxStyle.Critical, "NBX On Hold Marketing Error") = MsgBoxResult.Yes Then
            Dim response As Object
            ' InputBox returns an empty string on Cancel, so the report is still sent with a blank
            ' description.
            response = InputBox("Please give us a description of what you were doing when this happened. It would be helpful to include your company and a callback number as well. Please supply as much detail as possible.", "Feedback Program")

            ' The fields are separated by <br> tags, which only show as line breaks because
            ' IsBodyHtml is set below.
            Dim mail As New MailMessage("nbxmoh@onhold.example", "softwarebug@onhold.example", "BUG: NBX ON HOLD MARKETING", "Exception: " & e.Exception.Message & _
    "<br>" & "When: " & Now.ToString() & _
    "<br>" & "Version: " & My.Application.Info.Version.ToString() & _
    "<br>" & "Operating System: " & My.Computer.Info.OSFullName & _
    "<br>" & "Keycode: " & My.Settings.license & _
    "<br>" & "Description: " & response)
            mail.IsBodyHtml = True
            Try
                Dim smtp As New SmtpClient("mail.onhold.example")
                smtp.Send(mail)
            Catch ex As SmtpException
                MsgBox(ex.Message, MsgBoxStyle.Critical, " Error Message")
            End Try
            e.ExitApplication = True
            MsgBox("Thanks for your feedback.")
        Else
            e.ExitApplication = True
        End If
    End Sub

End Class
End Namespace
