Partial Class ConnectionSettings
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents ComboSpiPorts As System.Windows.Forms.ComboBox
    Friend WithEvents BtnCancel As System.Windows.Forms.Button
    Friend WithEvents BtnOk As System.Windows.Forms.Button
    Friend WithEvents GroupBoxTesterIfMode As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBoxTesterIf As System.Windows.Forms.GroupBox
    Friend WithEvents ChkBoxTesterIfEnable As System.Windows.Forms.CheckBox
    Friend WithEvents ComboTesterPort As System.Windows.Forms.ComboBox
    Friend WithEvents LblTesterPort As System.Windows.Forms.Label
    Friend WithEvents ComboBoxTesterProtocol As System.Windows.Forms.ComboBox
    Friend WithEvents LblTesterProtocol As System.Windows.Forms.Label
    Friend WithEvents ComboBoxTesterBaud As System.Windows.Forms.ComboBox
    Friend WithEvents LblBaudRate As System.Windows.Forms.Label
    Friend WithEvents LblSpiPort As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.BtnOk = New System.Windows.Forms.Button
        Me.BtnCancel = New System.Windows.Forms.Button
        Me.LblSpiPort = New System.Windows.Forms.Label
        Me.ComboSpiPorts = New System.Windows.Forms.ComboBox
        Me.GroupBoxTesterIfMode = New System.Windows.Forms.GroupBox
        Me.GroupBoxTesterIf = New System.Windows.Forms.GroupBox
        Me.ComboBoxTesterProtocol = New System.Windows.Forms.ComboBox
        Me.LblTesterProtocol = New System.Windows.Forms.Label
        Me.ComboBoxTesterBaud = New System.Windows.Forms.ComboBox
        Me.LblBaudRate = New System.Windows.Forms.Label
        Me.ComboTesterPort = New System.Windows.Forms.ComboBox
        Me.LblTesterPort = New System.Windows.Forms.Label
        Me.ChkBoxTesterIfEnable = New System.Windows.Forms.CheckBox
        Me.GroupBoxTesterIfMode.SuspendLayout()
        Me.GroupBoxTesterIf.SuspendLayout()
        Me.SuspendLayout()
        '
        'BtnOk
        '
        Me.BtnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.BtnOk.Location = New System.Drawing.Point(28, 256)
        Me.BtnOk.Name = "BtnOk"
        Me.BtnOk.Size = New System.Drawing.Size(92, 24)
        Me.BtnOk.TabIndex = 7
        Me.BtnOk.Text = "OK"
        '
        'BtnCancel
        '
        Me.BtnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.BtnCancel.Location = New System.Drawing.Point(129, 256)
        Me.BtnCancel.Name = "BtnCancel"
        Me.BtnCancel.Size = New System.Drawing.Size(94, 24)
        Me.BtnCancel.TabIndex = 8
        Me.BtnCancel.Text = "Cancel"
        '
        'LblSpiPort
        '
        Me.LblSpiPort.Location = New System.Drawing.Point(25, 20)
        Me.LblSpiPort.Name = "LblSpiPort"
        Me.LblSpiPort.Size = New System.Drawing.Size(77, 16)
        Me.LblSpiPort.TabIndex = 0
        Me.LblSpiPort.Text = "SPI Transport:"
        '
        'ComboSpiPorts
        '
        Me.ComboSpiPorts.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboSpiPorts.Location = New System.Drawing.Point(108, 17)
        Me.ComboSpiPorts.Name = "ComboSpiPorts"
        Me.ComboSpiPorts.Size = New System.Drawing.Size(115, 21)
        Me.ComboSpiPorts.TabIndex = 1
        '
        'GroupBoxTesterIfMode
        '
        Me.GroupBoxTesterIfMode.Controls.Add(Me.GroupBoxTesterIf)
        Me.GroupBoxTesterIfMode.Controls.Add(Me.ChkBoxTesterIfEnable)
        Me.GroupBoxTesterIfMode.Location = New System.Drawing.Point(12, 53)
        Me.GroupBoxTesterIfMode.Name = "GroupBoxTesterIfMode"
        Me.GroupBoxTesterIfMode.Size = New System.Drawing.Size(225, 197)
        Me.GroupBoxTesterIfMode.TabIndex = 6
        Me.GroupBoxTesterIfMode.TabStop = False
        Me.GroupBoxTesterIfMode.Text = "Tester Interface Mode"
        '
        'GroupBoxTesterIf
        '
        Me.GroupBoxTesterIf.Controls.Add(Me.ComboBoxTesterProtocol)
        Me.GroupBoxTesterIf.Controls.Add(Me.LblTesterProtocol)
        Me.GroupBoxTesterIf.Controls.Add(Me.ComboBoxTesterBaud)
        Me.GroupBoxTesterIf.Controls.Add(Me.LblBaudRate)
        Me.GroupBoxTesterIf.Controls.Add(Me.ComboTesterPort)
        Me.GroupBoxTesterIf.Controls.Add(Me.LblTesterPort)
        Me.GroupBoxTesterIf.Enabled = False
        Me.GroupBoxTesterIf.Location = New System.Drawing.Point(6, 65)
        Me.GroupBoxTesterIf.Name = "GroupBoxTesterIf"
        Me.GroupBoxTesterIf.Size = New System.Drawing.Size(213, 127)
        Me.GroupBoxTesterIf.TabIndex = 1
        Me.GroupBoxTesterIf.TabStop = False
        Me.GroupBoxTesterIf.Text = "Tester Interface"
        '
        'ComboBoxTesterProtocol
        '
        Me.ComboBoxTesterProtocol.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxTesterProtocol.Location = New System.Drawing.Point(111, 91)
        Me.ComboBoxTesterProtocol.Name = "ComboBoxTesterProtocol"
        Me.ComboBoxTesterProtocol.Size = New System.Drawing.Size(94, 21)
        Me.ComboBoxTesterProtocol.TabIndex = 5
        '
        'LblTesterProtocol
        '
        Me.LblTesterProtocol.Location = New System.Drawing.Point(7, 94)
        Me.LblTesterProtocol.Name = "LblTesterProtocol"
        Me.LblTesterProtocol.Size = New System.Drawing.Size(98, 16)
        Me.LblTesterProtocol.TabIndex = 4
        Me.LblTesterProtocol.Text = "Protocol:"
        '
        'ComboBoxTesterBaud
        '
        Me.ComboBoxTesterBaud.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxTesterBaud.Location = New System.Drawing.Point(111, 59)
        Me.ComboBoxTesterBaud.Name = "ComboBoxTesterBaud"
        Me.ComboBoxTesterBaud.Size = New System.Drawing.Size(94, 21)
        Me.ComboBoxTesterBaud.TabIndex = 3
        '
        'LblBaudRate
        '
        Me.LblBaudRate.Location = New System.Drawing.Point(7, 62)
        Me.LblBaudRate.Name = "LblBaudRate"
        Me.LblBaudRate.Size = New System.Drawing.Size(98, 16)
        Me.LblBaudRate.TabIndex = 2
        Me.LblBaudRate.Text = "Baud Rate (kbps):"
        '
        'ComboTesterPort
        '
        Me.ComboTesterPort.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboTesterPort.Location = New System.Drawing.Point(111, 26)
        Me.ComboTesterPort.Name = "ComboTesterPort"
        Me.ComboTesterPort.Size = New System.Drawing.Size(94, 21)
        Me.ComboTesterPort.TabIndex = 1
        '
        'LblTesterPort
        '
        Me.LblTesterPort.Location = New System.Drawing.Point(7, 29)
        Me.LblTesterPort.Name = "LblTesterPort"
        Me.LblTesterPort.Size = New System.Drawing.Size(98, 16)
        Me.LblTesterPort.TabIndex = 0
        Me.LblTesterPort.Text = "Port:"
        '
        'ChkBoxTesterIfEnable
        '
        Me.ChkBoxTesterIfEnable.AutoSize = True
        Me.ChkBoxTesterIfEnable.Location = New System.Drawing.Point(16, 33)
        Me.ChkBoxTesterIfEnable.Name = "ChkBoxTesterIfEnable"
        Me.ChkBoxTesterIfEnable.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.ChkBoxTesterIfEnable.Size = New System.Drawing.Size(59, 17)
        Me.ChkBoxTesterIfEnable.TabIndex = 0
        Me.ChkBoxTesterIfEnable.Text = "Enable"
        Me.ChkBoxTesterIfEnable.UseVisualStyleBackColor = True
        '
        'ConnectionSettings
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(248, 298)
        Me.ControlBox = False
        Me.Controls.Add(Me.GroupBoxTesterIfMode)
        Me.Controls.Add(Me.ComboSpiPorts)
        Me.Controls.Add(Me.LblSpiPort)
        Me.Controls.Add(Me.BtnCancel)
        Me.Controls.Add(Me.BtnOk)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ConnectionSettings"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Connection Settings"
        Me.GroupBoxTesterIfMode.ResumeLayout(False)
        Me.GroupBoxTesterIfMode.PerformLayout()
        Me.GroupBoxTesterIf.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
