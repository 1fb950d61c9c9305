<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ScriptSettingsDialog
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.CompanyUrlTextBox = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.CompanyAddressTextBox = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.CompanyCityTextBox = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.CompanyNameTextBox = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.NumOfficesTextBox = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.NumStaffTextBox = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.YearStartedTextBox = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.KnownForTextBox = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.FounderNameTextBox = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.BizModelTextBox = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.BizTypeTextBox = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.SpecialServiceTextBox = New System.Windows.Forms.TextBox()
        Me.OK_Button = New System.Windows.Forms.Button()
        Me.Cancel_Button = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(100, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Company URL"
        '
        'CompanyUrlTextBox
        '
        Me.CompanyUrlTextBox.Location = New System.Drawing.Point(130, 12)
        Me.CompanyUrlTextBox.Name = "CompanyUrlTextBox"
        Me.CompanyUrlTextBox.Size = New System.Drawing.Size(250, 21)
        Me.CompanyUrlTextBox.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 42)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(100, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Address"
        '
        'CompanyAddressTextBox
        '
        Me.CompanyAddressTextBox.Location = New System.Drawing.Point(130, 39)
        Me.CompanyAddressTextBox.Name = "CompanyAddressTextBox"
        Me.CompanyAddressTextBox.Size = New System.Drawing.Size(250, 21)
        Me.CompanyAddressTextBox.TabIndex = 3
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 69)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(100, 13)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "City"
        '
        'CompanyCityTextBox
        '
        Me.CompanyCityTextBox.Location = New System.Drawing.Point(130, 66)
        Me.CompanyCityTextBox.Name = "CompanyCityTextBox"
        Me.CompanyCityTextBox.Size = New System.Drawing.Size(250, 21)
        Me.CompanyCityTextBox.TabIndex = 5
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 96)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(100, 13)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Company name"
        '
        'CompanyNameTextBox
        '
        Me.CompanyNameTextBox.Location = New System.Drawing.Point(130, 93)
        Me.CompanyNameTextBox.Name = "CompanyNameTextBox"
        Me.CompanyNameTextBox.Size = New System.Drawing.Size(250, 21)
        Me.CompanyNameTextBox.TabIndex = 7
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(12, 123)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(100, 13)
        Me.Label5.TabIndex = 8
        Me.Label5.Text = "Number of offices"
        '
        'NumOfficesTextBox
        '
        Me.NumOfficesTextBox.Location = New System.Drawing.Point(130, 120)
        Me.NumOfficesTextBox.Name = "NumOfficesTextBox"
        Me.NumOfficesTextBox.Size = New System.Drawing.Size(250, 21)
        Me.NumOfficesTextBox.TabIndex = 9
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(12, 150)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(100, 13)
        Me.Label6.TabIndex = 10
        Me.Label6.Text = "Number of staff"
        '
        'NumStaffTextBox
        '
        Me.NumStaffTextBox.Location = New System.Drawing.Point(130, 147)
        Me.NumStaffTextBox.Name = "NumStaffTextBox"
        Me.NumStaffTextBox.Size = New System.Drawing.Size(250, 21)
        Me.NumStaffTextBox.TabIndex = 11
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(12, 177)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(100, 13)
        Me.Label7.TabIndex = 12
        Me.Label7.Text = "Year started"
        '
        'YearStartedTextBox
        '
        Me.YearStartedTextBox.Location = New System.Drawing.Point(130, 174)
        Me.YearStartedTextBox.Name = "YearStartedTextBox"
        Me.YearStartedTextBox.Size = New System.Drawing.Size(250, 21)
        Me.YearStartedTextBox.TabIndex = 13
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(12, 204)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(100, 13)
        Me.Label8.TabIndex = 14
        Me.Label8.Text = "Known for"
        '
        'KnownForTextBox
        '
        Me.KnownForTextBox.Location = New System.Drawing.Point(130, 201)
        Me.KnownForTextBox.Name = "KnownForTextBox"
        Me.KnownForTextBox.Size = New System.Drawing.Size(250, 21)
        Me.KnownForTextBox.TabIndex = 15
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(12, 231)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(100, 13)
        Me.Label9.TabIndex = 16
        Me.Label9.Text = "Founder's name"
        '
        'FounderNameTextBox
        '
        Me.FounderNameTextBox.Location = New System.Drawing.Point(130, 228)
        Me.FounderNameTextBox.Name = "FounderNameTextBox"
        Me.FounderNameTextBox.Size = New System.Drawing.Size(250, 21)
        Me.FounderNameTextBox.TabIndex = 17
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(12, 258)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(100, 13)
        Me.Label10.TabIndex = 18
        Me.Label10.Text = "Business model"
        '
        'BizModelTextBox
        '
        Me.BizModelTextBox.Location = New System.Drawing.Point(130, 255)
        Me.BizModelTextBox.Name = "BizModelTextBox"
        Me.BizModelTextBox.Size = New System.Drawing.Size(250, 21)
        Me.BizModelTextBox.TabIndex = 19
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(12, 285)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(100, 13)
        Me.Label11.TabIndex = 20
        Me.Label11.Text = "Business type"
        '
        'BizTypeTextBox
        '
        Me.BizTypeTextBox.Location = New System.Drawing.Point(130, 282)
        Me.BizTypeTextBox.Name = "BizTypeTextBox"
        Me.BizTypeTextBox.Size = New System.Drawing.Size(250, 21)
        Me.BizTypeTextBox.TabIndex = 21
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(12, 312)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(100, 13)
        Me.Label12.TabIndex = 22
        Me.Label12.Text = "Special service"
        '
        'SpecialServiceTextBox
        '
        Me.SpecialServiceTextBox.Location = New System.Drawing.Point(130, 309)
        Me.SpecialServiceTextBox.Name = "SpecialServiceTextBox"
        Me.SpecialServiceTextBox.Size = New System.Drawing.Size(250, 21)
        Me.SpecialServiceTextBox.TabIndex = 23
        '
        'OK_Button
        '
        Me.OK_Button.Location = New System.Drawing.Point(232, 342)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(67, 23)
        Me.OK_Button.TabIndex = 24
        Me.OK_Button.Text = "OK"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Location = New System.Drawing.Point(313, 342)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(67, 23)
        Me.Cancel_Button.TabIndex = 25
        Me.Cancel_Button.Text = "Cancel"
        '
        'ScriptSettingsDialog
        '
        Me.AcceptButton = Me.OK_Button
        Me.CancelButton = Me.Cancel_Button
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(392, 377)
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ScriptSettingsDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Script Settings"
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.CompanyUrlTextBox)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.CompanyAddressTextBox)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.CompanyCityTextBox)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.CompanyNameTextBox)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.NumOfficesTextBox)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.NumStaffTextBox)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.YearStartedTextBox)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.KnownForTextBox)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.FounderNameTextBox)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.BizModelTextBox)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.BizTypeTextBox)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.SpecialServiceTextBox)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.Cancel_Button)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents CompanyUrlTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents CompanyAddressTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents CompanyCityTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents CompanyNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents NumOfficesTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents NumStaffTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents YearStartedTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents KnownForTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents FounderNameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents BizModelTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents BizTypeTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents SpecialServiceTextBox As System.Windows.Forms.TextBox
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button

End Class
