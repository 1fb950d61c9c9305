Public Class Form2

    ''' <summary>
    ''' Form1 puts the help page's path in Tag before it shows this form.
    ''' </summary>
    Private Sub Form2_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.WebBrowser1.Navigate(CStr(Me.Tag))
    End Sub

End Class
