''' <summary>
''' Lets the user edit the marketing values kept as one delimited string in
''' My.Settings.marketingSettings. Load splits that string into the text boxes, and OK joins the
''' boxes back into it. Both go through Fields, so a value keeps its position across a save and a
''' reload.
''' </summary>
Public Class ScriptSettingsDialog

    ''' <summary>
    ''' The fields in the order that the web page GO_SCRIPTGEN reads them from
    ''' My.Settings.marketingSettings, where they are joined by Chr(253).
    ''' </summary>
    Private Function Fields() As TextBox()
        Return New TextBox() {CompanyUrlTextBox, CompanyAddressTextBox, CompanyCityTextBox, CompanyNameTextBox, _
            NumOfficesTextBox, NumStaffTextBox, YearStartedTextBox, KnownForTextBox, FounderNameTextBox, _
            BizModelTextBox, BizTypeTextBox, SpecialServiceTextBox}
    End Function

    Private Sub ScriptSettingsDialog_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim values() As String = My.Settings.marketingSettings.Split(Chr(253))
        Dim boxes() As TextBox = Fields()
        ' Math.Min keeps a stored string with more or fewer values than boxes within both arrays.
        ' For example, two values fill only the first two boxes, and the rest keep their designer
        ' text.
        For i As Integer = 0 To Math.Min(values.Length, boxes.Length) - 1
            boxes(i).Text = values(i)
        Next
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Dim values As New List(Of String)
        For Each box As TextBox In Fields()
            values.Add(box.Text)
        Next
        ' All twelve boxes are written, empty ones included, so the next load finds every value at
        ' its own index.
        My.Settings.marketingSettings = String.Join(Chr(253), values.ToArray())
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

End Class
