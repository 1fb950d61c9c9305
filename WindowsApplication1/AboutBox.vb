''' <summary>
''' Fills the About dialog's caption and labels from the application's assembly information when the
''' form loads. The OK button only closes the dialog, so nothing on it is stored.
''' </summary>
Public Class AboutBox

    Private Sub AboutBox_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = "About " & My.Application.Info.Title
        Me.LabelTitle.Text = My.Application.Info.Title
        Me.LabelVersion.Text = "Version " & My.Application.Info.Version.ToString
        Me.TextBoxDescription.Text = My.Application.Info.Description
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.Close()
    End Sub

End Class
