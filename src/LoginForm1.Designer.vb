Imports System

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LoginForm1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
    Friend WithEvents LogoPictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents UsernameLabel As System.Windows.Forms.Label
    Friend WithEvents PasswordLabel As System.Windows.Forms.Label
    Friend WithEvents ICR_Licence As System.Windows.Forms.TextBox
    Friend WithEvents SerialNo As System.Windows.Forms.TextBox
    Friend WithEvents OK As System.Windows.Forms.Button
    Friend WithEvents Cancel As System.Windows.Forms.Button

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LoginForm1))
        Me.LogoPictureBox = New System.Windows.Forms.PictureBox()
        Me.UsernameLabel = New System.Windows.Forms.Label()
        Me.PasswordLabel = New System.Windows.Forms.Label()
        Me.ICR_Licence = New System.Windows.Forms.TextBox()
        Me.SerialNo = New System.Windows.Forms.TextBox()
        Me.OK = New System.Windows.Forms.Button()
        Me.Cancel = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.EPOS_IP = New System.Windows.Forms.TextBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.ConnStatus = New System.Windows.Forms.TextBox()
        Me.ValidLicence = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TillPass = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.DVR_IP = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.DVR_Port = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.LiveData = New System.Windows.Forms.TextBox()
        Me.TraceBox4 = New System.Windows.Forms.TextBox()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.DitchCurrency = New System.Windows.Forms.CheckBox()
        Me.CurrSymbol = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.PriceFavours = New System.Windows.Forms.CheckBox()
        Me.DVRTXT = New System.Windows.Forms.TextBox()
        CType(Me.LogoPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LogoPictureBox
        '
        Me.LogoPictureBox.Image = CType(resources.GetObject("LogoPictureBox.Image"), System.Drawing.Image)
        Me.LogoPictureBox.Location = New System.Drawing.Point(8, 8)
        Me.LogoPictureBox.Name = "LogoPictureBox"
        Me.LogoPictureBox.Size = New System.Drawing.Size(195, 84)
        Me.LogoPictureBox.TabIndex = 0
        Me.LogoPictureBox.TabStop = False
        '
        'UsernameLabel
        '
        Me.UsernameLabel.Location = New System.Drawing.Point(277, 65)
        Me.UsernameLabel.Name = "UsernameLabel"
        Me.UsernameLabel.Size = New System.Drawing.Size(143, 23)
        Me.UsernameLabel.TabIndex = 4
        Me.UsernameLabel.Text = "ICR Licence Number"
        Me.UsernameLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'PasswordLabel
        '
        Me.PasswordLabel.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.PasswordLabel.Location = New System.Drawing.Point(277, 90)
        Me.PasswordLabel.Name = "PasswordLabel"
        Me.PasswordLabel.Size = New System.Drawing.Size(143, 23)
        Me.PasswordLabel.TabIndex = 7
        Me.PasswordLabel.Text = "ATM/POS Serial Number"
        Me.PasswordLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ICR_Licence
        '
        Me.ICR_Licence.BackColor = System.Drawing.SystemColors.Window
        Me.ICR_Licence.Location = New System.Drawing.Point(431, 67)
        Me.ICR_Licence.Name = "ICR_Licence"
        Me.ICR_Licence.ReadOnly = True
        Me.ICR_Licence.Size = New System.Drawing.Size(151, 20)
        Me.ICR_Licence.TabIndex = 5
        '
        'SerialNo
        '
        Me.SerialNo.Location = New System.Drawing.Point(431, 92)
        Me.SerialNo.Name = "SerialNo"
        Me.SerialNo.Size = New System.Drawing.Size(151, 20)
        Me.SerialNo.TabIndex = 8
        '
        'OK
        '
        Me.OK.Location = New System.Drawing.Point(510, 458)
        Me.OK.Name = "OK"
        Me.OK.Size = New System.Drawing.Size(94, 23)
        Me.OK.TabIndex = 38
        Me.OK.Text = "&Start Monitor"
        '
        'Cancel
        '
        Me.Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel.Location = New System.Drawing.Point(613, 458)
        Me.Cancel.Name = "Cancel"
        Me.Cancel.Size = New System.Drawing.Size(94, 23)
        Me.Cancel.TabIndex = 39
        Me.Cancel.Text = "&Exit"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(252, 45)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(168, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Till IP Address (127.0.0.1) for local"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'EPOS_IP
        '
        Me.EPOS_IP.Location = New System.Drawing.Point(431, 42)
        Me.EPOS_IP.Name = "EPOS_IP"
        Me.EPOS_IP.Size = New System.Drawing.Size(151, 20)
        Me.EPOS_IP.TabIndex = 2
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(598, 40)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(117, 22)
        Me.Button1.TabIndex = 3
        Me.Button1.Text = "Check/Get Licence"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'ConnStatus
        '
        Me.ConnStatus.BackColor = System.Drawing.SystemColors.Control
        Me.ConnStatus.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ConnStatus.Location = New System.Drawing.Point(599, 67)
        Me.ConnStatus.Name = "ConnStatus"
        Me.ConnStatus.ReadOnly = True
        Me.ConnStatus.Size = New System.Drawing.Size(116, 13)
        Me.ConnStatus.TabIndex = 6
        '
        'ValidLicence
        '
        Me.ValidLicence.BackColor = System.Drawing.SystemColors.Control
        Me.ValidLicence.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ValidLicence.Location = New System.Drawing.Point(598, 121)
        Me.ValidLicence.Name = "ValidLicence"
        Me.ValidLicence.Size = New System.Drawing.Size(116, 13)
        Me.ValidLicence.TabIndex = 12
        '
        'Label2
        '
        Me.Label2.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Label2.Location = New System.Drawing.Point(277, 116)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(143, 23)
        Me.Label2.TabIndex = 10
        Me.Label2.Text = "Till Password (If Applicable)"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TillPass
        '
        Me.TillPass.Location = New System.Drawing.Point(431, 118)
        Me.TillPass.Name = "TillPass"
        Me.TillPass.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TillPass.Size = New System.Drawing.Size(151, 20)
        Me.TillPass.TabIndex = 11
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(220, 16)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(154, 17)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "EPOS System Setup"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(220, 157)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(144, 17)
        Me.Label4.TabIndex = 13
        Me.Label4.Text = "DVR System Setup"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'DVR_IP
        '
        Me.DVR_IP.Location = New System.Drawing.Point(431, 183)
        Me.DVR_IP.Name = "DVR_IP"
        Me.DVR_IP.Size = New System.Drawing.Size(151, 20)
        Me.DVR_IP.TabIndex = 15
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(252, 186)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(168, 13)
        Me.Label5.TabIndex = 14
        Me.Label5.Text = "DVR IP Address"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'DVR_Port
        '
        Me.DVR_Port.Location = New System.Drawing.Point(431, 209)
        Me.DVR_Port.Name = "DVR_Port"
        Me.DVR_Port.Size = New System.Drawing.Size(151, 20)
        Me.DVR_Port.TabIndex = 17
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(252, 212)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(168, 13)
        Me.Label6.TabIndex = 16
        Me.Label6.Text = "DVR Port Number"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(11, 248)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(144, 17)
        Me.Label7.TabIndex = 18
        Me.Label7.Text = "Live Data from ICR"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LiveData
        '
        Me.LiveData.BackColor = System.Drawing.SystemColors.Info
        Me.LiveData.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LiveData.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LiveData.Location = New System.Drawing.Point(13, 268)
        Me.LiveData.Multiline = True
        Me.LiveData.Name = "LiveData"
        Me.LiveData.ReadOnly = True
        Me.LiveData.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.LiveData.Size = New System.Drawing.Size(356, 213)
        Me.LiveData.TabIndex = 40
        Me.LiveData.WordWrap = False
        '
        'TraceBox4
        '
        Me.TraceBox4.Location = New System.Drawing.Point(431, 235)
        Me.TraceBox4.Name = "TraceBox4"
        Me.TraceBox4.Size = New System.Drawing.Size(151, 20)
        Me.TraceBox4.TabIndex = 36
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(598, 93)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(117, 22)
        Me.Button2.TabIndex = 9
        Me.Button2.Text = "Validate Serial No"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Enabled = False
        Me.Label12.ForeColor = System.Drawing.SystemColors.ButtonShadow
        Me.Label12.Location = New System.Drawing.Point(11, 484)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(138, 13)
        Me.Label12.TabIndex = 41
        Me.Label12.Text = "(C) 2014 - MineDex"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(9, 96)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(194, 143)
        Me.Label13.TabIndex = 42
        Me.Label13.Text = resources.GetString("Label13.Text")
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(252, 237)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(168, 13)
        Me.Label8.TabIndex = 43
        Me.Label8.Text = "DVR Identifier for till"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.Location = New System.Drawing.Point(428, 297)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(139, 17)
        Me.Label9.TabIndex = 44
        Me.Label9.Text = "Live Data for DVR"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'DitchCurrency
        '
        Me.DitchCurrency.AutoSize = True
        Me.DitchCurrency.Location = New System.Drawing.Point(598, 181)
        Me.DitchCurrency.Name = "DitchCurrency"
        Me.DitchCurrency.Size = New System.Drawing.Size(130, 17)
        Me.DitchCurrency.TabIndex = 45
        Me.DitchCurrency.Text = "Hide Currency Symbol"
        Me.DitchCurrency.UseVisualStyleBackColor = True
        '
        'CurrSymbol
        '
        Me.CurrSymbol.Location = New System.Drawing.Point(693, 209)
        Me.CurrSymbol.Name = "CurrSymbol"
        Me.CurrSymbol.Size = New System.Drawing.Size(26, 20)
        Me.CurrSymbol.TabIndex = 47
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(590, 212)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(94, 13)
        Me.Label10.TabIndex = 46
        Me.Label10.Text = "Currency Symbol"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'PriceFavours
        '
        Me.PriceFavours.AutoSize = True
        Me.PriceFavours.Location = New System.Drawing.Point(598, 236)
        Me.PriceFavours.Name = "PriceFavours"
        Me.PriceFavours.Size = New System.Drawing.Size(119, 30)
        Me.PriceFavours.TabIndex = 48
        Me.PriceFavours.Text = "Hide Price in favour" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "of Description"
        Me.PriceFavours.UseVisualStyleBackColor = True
        '
        'DVRTXT
        '
        Me.DVRTXT.BackColor = System.Drawing.SystemColors.Info
        Me.DVRTXT.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.DVRTXT.Font = New System.Drawing.Font("Verdana", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DVRTXT.Location = New System.Drawing.Point(431, 320)
        Me.DVRTXT.Multiline = True
        Me.DVRTXT.Name = "DVRTXT"
        Me.DVRTXT.ReadOnly = True
        Me.DVRTXT.Size = New System.Drawing.Size(224, 111)
        Me.DVRTXT.TabIndex = 49
        Me.DVRTXT.WordWrap = False
        '
        'LoginForm1
        '
        Me.AcceptButton = Me.OK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.Cancel
        Me.ClientSize = New System.Drawing.Size(731, 500)
        Me.Controls.Add(Me.DVRTXT)
        Me.Controls.Add(Me.PriceFavours)
        Me.Controls.Add(Me.CurrSymbol)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.DitchCurrency)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.TraceBox4)
        Me.Controls.Add(Me.LiveData)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.DVR_Port)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.DVR_IP)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.TillPass)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.ValidLicence)
        Me.Controls.Add(Me.ConnStatus)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.EPOS_IP)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Cancel)
        Me.Controls.Add(Me.OK)
        Me.Controls.Add(Me.SerialNo)
        Me.Controls.Add(Me.ICR_Licence)
        Me.Controls.Add(Me.PasswordLabel)
        Me.Controls.Add(Me.UsernameLabel)
        Me.Controls.Add(Me.LogoPictureBox)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.Name = "LoginForm1"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ATM POS Configuration"
        CType(Me.LogoPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents EPOS_IP As System.Windows.Forms.TextBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents ConnStatus As System.Windows.Forms.TextBox
    Friend WithEvents ValidLicence As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TillPass As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents DVR_IP As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents DVR_Port As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents LiveData As System.Windows.Forms.TextBox
    Friend WithEvents TraceBox4 As System.Windows.Forms.TextBox
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents DitchCurrency As System.Windows.Forms.CheckBox
    Friend WithEvents CurrSymbol As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents PriceFavours As System.Windows.Forms.CheckBox
    Friend WithEvents DVRTXT As System.Windows.Forms.TextBox

End Class
