Imports System.ComponentModel
Imports System.Windows.Forms

Partial Class PTestFwConnectionSettings
    Inherits Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.BtnOk = New System.Windows.Forms.Button()
        Me.BtnCancel = New System.Windows.Forms.Button()
        Me.LblPtestFw = New System.Windows.Forms.Label()
        Me.TextBoxPtestFw = New System.Windows.Forms.TextBox()
        Me.BtnPtFwBrowse = New System.Windows.Forms.Button()
        Me.DlgFileOpenPtestFw = New System.Windows.Forms.OpenFileDialog()
        Me.GroupBoxCsSettings = New System.Windows.Forms.GroupBox()
        Me.GroupBoxOtauCs = New System.Windows.Forms.GroupBox()
        Me.GroupBoxFlashPios = New System.Windows.Forms.GroupBox()
        Me.NumberUpDownFlashMisoPio = New System.Windows.Forms.NumericUpDown()
        Me.NumberUpDownFlashClockPio = New System.Windows.Forms.NumericUpDown()
        Me.ChkBoxUseDefaultFlashPios = New System.Windows.Forms.CheckBox()
        Me.LblFlashClockPio = New System.Windows.Forms.Label()
        Me.LblFlashMisoPio = New System.Windows.Forms.Label()
        Me.NumUpDownDranebexOtauVer = New System.Windows.Forms.NumericUpDown()
        Me.TextBoxOtauAppOffset = New System.Windows.Forms.TextBox()
        Me.RadBtnOtauAppOffset = New System.Windows.Forms.RadioButton()
        Me.RadBtnOtauDranebexVer = New System.Windows.Forms.RadioButton()
        Me.RadBtnOtauCsDisabled = New System.Windows.Forms.RadioButton()
        Me.GroupBoxCsSourceFile = New System.Windows.Forms.GroupBox()
        Me.TextBoxCsSourceFile = New System.Windows.Forms.TextBox()
        Me.BtnCsSourceFileBrowse = New System.Windows.Forms.Button()
        Me.GroupBoxNvmType = New System.Windows.Forms.GroupBox()
        Me.RadBtnNvmTypeSpiFlash = New System.Windows.Forms.RadioButton()
        Me.RadBtnNvmTypeEEPROM = New System.Windows.Forms.RadioButton()
        Me.GroupBoxCsSource = New System.Windows.Forms.GroupBox()
        Me.RadBtnCsSourcePtest = New System.Windows.Forms.RadioButton()
        Me.RadBtnCsSourceFile = New System.Windows.Forms.RadioButton()
        Me.RadBtnCsSourceChip = New System.Windows.Forms.RadioButton()
        Me.DlgFileOpenCsSource = New System.Windows.Forms.OpenFileDialog()
        Me.GroupBoxCsSettings.SuspendLayout()
        Me.GroupBoxOtauCs.SuspendLayout()
        Me.GroupBoxFlashPios.SuspendLayout()
        CType(Me.NumberUpDownFlashMisoPio, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumberUpDownFlashClockPio, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumUpDownDranebexOtauVer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBoxCsSourceFile.SuspendLayout()
        Me.GroupBoxNvmType.SuspendLayout()
        Me.GroupBoxCsSource.SuspendLayout()
        Me.SuspendLayout()
        '
        'BtnOk
        '
        Me.BtnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.BtnOk.Location = New System.Drawing.Point(121, 347)
        Me.BtnOk.Name = "BtnOk"
        Me.BtnOk.Size = New System.Drawing.Size(95, 24)
        Me.BtnOk.TabIndex = 7
        Me.BtnOk.Text = "OK"
        '
        'BtnCancel
        '
        Me.BtnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.BtnCancel.Location = New System.Drawing.Point(233, 347)
        Me.BtnCancel.Name = "BtnCancel"
        Me.BtnCancel.Size = New System.Drawing.Size(94, 24)
        Me.BtnCancel.TabIndex = 8
        Me.BtnCancel.Text = "Cancel"
        '
        'LblPtestFw
        '
        Me.LblPtestFw.Location = New System.Drawing.Point(9, 10)
        Me.LblPtestFw.Name = "LblPtestFw"
        Me.LblPtestFw.Size = New System.Drawing.Size(88, 16)
        Me.LblPtestFw.TabIndex = 2
        Me.LblPtestFw.Text = "Ptest Firmware:"
        '
        'TextBoxPtestFw
        '
        Me.TextBoxPtestFw.Location = New System.Drawing.Point(12, 29)
        Me.TextBoxPtestFw.Name = "TextBoxPtestFw"
        Me.TextBoxPtestFw.Size = New System.Drawing.Size(340, 20)
        Me.TextBoxPtestFw.TabIndex = 3
        '
        'BtnPtFwBrowse
        '
        Me.BtnPtFwBrowse.Location = New System.Drawing.Point(358, 27)
        Me.BtnPtFwBrowse.Name = "BtnPtFwBrowse"
        Me.BtnPtFwBrowse.Size = New System.Drawing.Size(58, 23)
        Me.BtnPtFwBrowse.TabIndex = 4
        Me.BtnPtFwBrowse.Text = "Browse"
        Me.BtnPtFwBrowse.UseVisualStyleBackColor = True
        '
        'DlgFileOpenPtestFw
        '
        '
        'GroupBoxCsSettings
        '
        Me.GroupBoxCsSettings.Controls.Add(Me.GroupBoxOtauCs)
        Me.GroupBoxCsSettings.Controls.Add(Me.GroupBoxCsSourceFile)
        Me.GroupBoxCsSettings.Controls.Add(Me.GroupBoxNvmType)
        Me.GroupBoxCsSettings.Controls.Add(Me.GroupBoxCsSource)
        Me.GroupBoxCsSettings.Location = New System.Drawing.Point(12, 64)
        Me.GroupBoxCsSettings.Name = "GroupBoxCsSettings"
        Me.GroupBoxCsSettings.Size = New System.Drawing.Size(404, 277)
        Me.GroupBoxCsSettings.TabIndex = 5
        Me.GroupBoxCsSettings.TabStop = False
        Me.GroupBoxCsSettings.Text = "Configuration Settings"
        '
        'GroupBoxOtauCs
        '
        Me.GroupBoxOtauCs.Controls.Add(Me.GroupBoxFlashPios)
        Me.GroupBoxOtauCs.Controls.Add(Me.NumUpDownDranebexOtauVer)
        Me.GroupBoxOtauCs.Controls.Add(Me.TextBoxOtauAppOffset)
        Me.GroupBoxOtauCs.Controls.Add(Me.RadBtnOtauAppOffset)
        Me.GroupBoxOtauCs.Controls.Add(Me.RadBtnOtauDranebexVer)
        Me.GroupBoxOtauCs.Controls.Add(Me.RadBtnOtauCsDisabled)
        Me.GroupBoxOtauCs.Enabled = False
        Me.GroupBoxOtauCs.Location = New System.Drawing.Point(6, 173)
        Me.GroupBoxOtauCs.Name = "GroupBoxOtauCs"
        Me.GroupBoxOtauCs.Size = New System.Drawing.Size(392, 98)
        Me.GroupBoxOtauCs.TabIndex = 3
        Me.GroupBoxOtauCs.TabStop = False
        Me.GroupBoxOtauCs.Text = "Use OTA Update Application CS"
        '
        'GroupBoxFlashPios
        '
        Me.GroupBoxFlashPios.Controls.Add(Me.NumberUpDownFlashMisoPio)
        Me.GroupBoxFlashPios.Controls.Add(Me.NumberUpDownFlashClockPio)
        Me.GroupBoxFlashPios.Controls.Add(Me.ChkBoxUseDefaultFlashPios)
        Me.GroupBoxFlashPios.Controls.Add(Me.LblFlashClockPio)
        Me.GroupBoxFlashPios.Controls.Add(Me.LblFlashMisoPio)
        Me.GroupBoxFlashPios.Location = New System.Drawing.Point(251, 12)
        Me.GroupBoxFlashPios.Name = "GroupBoxFlashPios"
        Me.GroupBoxFlashPios.Size = New System.Drawing.Size(135, 80)
        Me.GroupBoxFlashPios.TabIndex = 5
        Me.GroupBoxFlashPios.TabStop = False
        Me.GroupBoxFlashPios.Text = "Flash PIO Settings"
        '
        'NumberUpDownFlashMisoPio
        '
        Me.NumberUpDownFlashMisoPio.Location = New System.Drawing.Point(83, 56)
        Me.NumberUpDownFlashMisoPio.Maximum = New Decimal(New Integer() {63, 0, 0, 0})
        Me.NumberUpDownFlashMisoPio.Name = "NumberUpDownFlashMisoPio"
        Me.NumberUpDownFlashMisoPio.Size = New System.Drawing.Size(46, 20)
        Me.NumberUpDownFlashMisoPio.TabIndex = 2
        Me.NumberUpDownFlashMisoPio.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.NumberUpDownFlashMisoPio.Value = New Decimal(New Integer() {10, 0, 0, 0})
        '
        'NumberUpDownFlashClockPio
        '
        Me.NumberUpDownFlashClockPio.Location = New System.Drawing.Point(83, 33)
        Me.NumberUpDownFlashClockPio.Maximum = New Decimal(New Integer() {63, 0, 0, 0})
        Me.NumberUpDownFlashClockPio.Name = "NumberUpDownFlashClockPio"
        Me.NumberUpDownFlashClockPio.Size = New System.Drawing.Size(46, 20)
        Me.NumberUpDownFlashClockPio.TabIndex = 1
        Me.NumberUpDownFlashClockPio.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.NumberUpDownFlashClockPio.Value = New Decimal(New Integer() {9, 0, 0, 0})
        '
        'ChkBoxUseDefaultFlashPios
        '
        Me.ChkBoxUseDefaultFlashPios.AutoSize = True
        Me.ChkBoxUseDefaultFlashPios.Checked = True
        Me.ChkBoxUseDefaultFlashPios.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ChkBoxUseDefaultFlashPios.Location = New System.Drawing.Point(44, 15)
        Me.ChkBoxUseDefaultFlashPios.Name = "ChkBoxUseDefaultFlashPios"
        Me.ChkBoxUseDefaultFlashPios.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.ChkBoxUseDefaultFlashPios.Size = New System.Drawing.Size(85, 17)
        Me.ChkBoxUseDefaultFlashPios.TabIndex = 0
        Me.ChkBoxUseDefaultFlashPios.Text = "Use defaults"
        Me.ChkBoxUseDefaultFlashPios.UseVisualStyleBackColor = True
        '
        'LblFlashClockPio
        '
        Me.LblFlashClockPio.Location = New System.Drawing.Point(2, 35)
        Me.LblFlashClockPio.Name = "LblFlashClockPio"
        Me.LblFlashClockPio.Size = New System.Drawing.Size(81, 16)
        Me.LblFlashClockPio.TabIndex = 0
        Me.LblFlashClockPio.Text = "CLOCK PIO:"
        Me.LblFlashClockPio.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'LblFlashMisoPio
        '
        Me.LblFlashMisoPio.Location = New System.Drawing.Point(2, 57)
        Me.LblFlashMisoPio.Name = "LblFlashMisoPio"
        Me.LblFlashMisoPio.Size = New System.Drawing.Size(81, 16)
        Me.LblFlashMisoPio.TabIndex = 0
        Me.LblFlashMisoPio.Text = "MISO PIO:"
        Me.LblFlashMisoPio.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'NumUpDownDranebexOtauVer
        '
        Me.NumUpDownDranebexOtauVer.Location = New System.Drawing.Point(199, 45)
        Me.NumUpDownDranebexOtauVer.Name = "NumUpDownDranebexOtauVer"
        Me.NumUpDownDranebexOtauVer.Size = New System.Drawing.Size(46, 20)
        Me.NumUpDownDranebexOtauVer.TabIndex = 2
        Me.NumUpDownDranebexOtauVer.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TextBoxOtauAppOffset
        '
        Me.TextBoxOtauAppOffset.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.TextBoxOtauAppOffset.Location = New System.Drawing.Point(199, 68)
        Me.TextBoxOtauAppOffset.MaxLength = 6
        Me.TextBoxOtauAppOffset.Name = "TextBoxOtauAppOffset"
        Me.TextBoxOtauAppOffset.Size = New System.Drawing.Size(46, 20)
        Me.TextBoxOtauAppOffset.TabIndex = 4
        Me.TextBoxOtauAppOffset.Text = "0"
        Me.TextBoxOtauAppOffset.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'RadBtnOtauAppOffset
        '
        Me.RadBtnOtauAppOffset.AutoSize = True
        Me.RadBtnOtauAppOffset.Location = New System.Drawing.Point(6, 71)
        Me.RadBtnOtauAppOffset.Name = "RadBtnOtauAppOffset"
        Me.RadBtnOtauAppOffset.Size = New System.Drawing.Size(192, 17)
        Me.RadBtnOtauAppOffset.TabIndex = 3
        Me.RadBtnOtauAppOffset.Text = "OTA Update App. Offset (bytes): 0x"
        Me.RadBtnOtauAppOffset.UseVisualStyleBackColor = True
        '
        'RadBtnOtauDranebexVer
        '
        Me.RadBtnOtauDranebexVer.AutoSize = True
        Me.RadBtnOtauDranebexVer.Location = New System.Drawing.Point(6, 45)
        Me.RadBtnOtauDranebexVer.Name = "RadBtnOtauDranebexVer"
        Me.RadBtnOtauDranebexVer.Size = New System.Drawing.Size(151, 17)
        Me.RadBtnOtauDranebexVer.TabIndex = 1
        Me.RadBtnOtauDranebexVer.Text = "TELDEDOR OTA Update Version:"
        Me.RadBtnOtauDranebexVer.UseVisualStyleBackColor = True
        '
        'RadBtnOtauCsDisabled
        '
        Me.RadBtnOtauCsDisabled.AutoSize = True
        Me.RadBtnOtauCsDisabled.Checked = True
        Me.RadBtnOtauCsDisabled.Location = New System.Drawing.Point(6, 19)
        Me.RadBtnOtauCsDisabled.Name = "RadBtnOtauCsDisabled"
        Me.RadBtnOtauCsDisabled.Size = New System.Drawing.Size(66, 17)
        Me.RadBtnOtauCsDisabled.TabIndex = 0
        Me.RadBtnOtauCsDisabled.TabStop = True
        Me.RadBtnOtauCsDisabled.Text = "Disabled"
        Me.RadBtnOtauCsDisabled.UseVisualStyleBackColor = True
        '
        'GroupBoxCsSourceFile
        '
        Me.GroupBoxCsSourceFile.Controls.Add(Me.TextBoxCsSourceFile)
        Me.GroupBoxCsSourceFile.Controls.Add(Me.BtnCsSourceFileBrowse)
        Me.GroupBoxCsSourceFile.Enabled = False
        Me.GroupBoxCsSourceFile.Location = New System.Drawing.Point(6, 114)
        Me.GroupBoxCsSourceFile.Name = "GroupBoxCsSourceFile"
        Me.GroupBoxCsSourceFile.Size = New System.Drawing.Size(392, 53)
        Me.GroupBoxCsSourceFile.TabIndex = 2
        Me.GroupBoxCsSourceFile.TabStop = False
        Me.GroupBoxCsSourceFile.Text = "CS Source File"
        '
        'TextBoxCsSourceFile
        '
        Me.TextBoxCsSourceFile.Location = New System.Drawing.Point(5, 27)
        Me.TextBoxCsSourceFile.Name = "TextBoxCsSourceFile"
        Me.TextBoxCsSourceFile.Size = New System.Drawing.Size(319, 20)
        Me.TextBoxCsSourceFile.TabIndex = 0
        '
        'BtnCsSourceFileBrowse
        '
        Me.BtnCsSourceFileBrowse.Location = New System.Drawing.Point(334, 25)
        Me.BtnCsSourceFileBrowse.Name = "BtnCsSourceFileBrowse"
        Me.BtnCsSourceFileBrowse.Size = New System.Drawing.Size(52, 23)
        Me.BtnCsSourceFileBrowse.TabIndex = 1
        Me.BtnCsSourceFileBrowse.Text = "Browse"
        Me.BtnCsSourceFileBrowse.UseVisualStyleBackColor = True
        '
        'GroupBoxNvmType
        '
        Me.GroupBoxNvmType.Controls.Add(Me.RadBtnNvmTypeSpiFlash)
        Me.GroupBoxNvmType.Controls.Add(Me.RadBtnNvmTypeEEPROM)
        Me.GroupBoxNvmType.Enabled = False
        Me.GroupBoxNvmType.Location = New System.Drawing.Point(175, 19)
        Me.GroupBoxNvmType.Name = "GroupBoxNvmType"
        Me.GroupBoxNvmType.Size = New System.Drawing.Size(223, 91)
        Me.GroupBoxNvmType.TabIndex = 1
        Me.GroupBoxNvmType.TabStop = False
        Me.GroupBoxNvmType.Text = "Chip NVM Type"
        '
        'RadBtnNvmTypeSpiFlash
        '
        Me.RadBtnNvmTypeSpiFlash.AutoSize = True
        Me.RadBtnNvmTypeSpiFlash.Location = New System.Drawing.Point(6, 42)
        Me.RadBtnNvmTypeSpiFlash.Name = "RadBtnNvmTypeSpiFlash"
        Me.RadBtnNvmTypeSpiFlash.Size = New System.Drawing.Size(70, 17)
        Me.RadBtnNvmTypeSpiFlash.TabIndex = 1
        Me.RadBtnNvmTypeSpiFlash.Text = "SPI Flash"
        Me.RadBtnNvmTypeSpiFlash.UseVisualStyleBackColor = True
        '
        'RadBtnNvmTypeEEPROM
        '
        Me.RadBtnNvmTypeEEPROM.AutoSize = True
        Me.RadBtnNvmTypeEEPROM.Checked = True
        Me.RadBtnNvmTypeEEPROM.Location = New System.Drawing.Point(6, 19)
        Me.RadBtnNvmTypeEEPROM.Name = "RadBtnNvmTypeEEPROM"
        Me.RadBtnNvmTypeEEPROM.Size = New System.Drawing.Size(71, 17)
        Me.RadBtnNvmTypeEEPROM.TabIndex = 0
        Me.RadBtnNvmTypeEEPROM.TabStop = True
        Me.RadBtnNvmTypeEEPROM.Text = "EEPROM"
        Me.RadBtnNvmTypeEEPROM.UseVisualStyleBackColor = True
        '
        'GroupBoxCsSource
        '
        Me.GroupBoxCsSource.Controls.Add(Me.RadBtnCsSourcePtest)
        Me.GroupBoxCsSource.Controls.Add(Me.RadBtnCsSourceFile)
        Me.GroupBoxCsSource.Controls.Add(Me.RadBtnCsSourceChip)
        Me.GroupBoxCsSource.Location = New System.Drawing.Point(6, 19)
        Me.GroupBoxCsSource.Name = "GroupBoxCsSource"
        Me.GroupBoxCsSource.Size = New System.Drawing.Size(163, 91)
        Me.GroupBoxCsSource.TabIndex = 0
        Me.GroupBoxCsSource.TabStop = False
        Me.GroupBoxCsSource.Text = "Source"
        '
        'RadBtnCsSourcePtest
        '
        Me.RadBtnCsSourcePtest.AutoSize = True
        Me.RadBtnCsSourcePtest.Checked = True
        Me.RadBtnCsSourcePtest.Location = New System.Drawing.Point(6, 19)
        Me.RadBtnCsSourcePtest.Name = "RadBtnCsSourcePtest"
        Me.RadBtnCsSourcePtest.Size = New System.Drawing.Size(136, 17)
        Me.RadBtnCsSourcePtest.TabIndex = 0
        Me.RadBtnCsSourcePtest.TabStop = True
        Me.RadBtnCsSourcePtest.Text = "Ptest Firmware Defaults"
        Me.RadBtnCsSourcePtest.UseVisualStyleBackColor = True
        '
        'RadBtnCsSourceFile
        '
        Me.RadBtnCsSourceFile.AutoSize = True
        Me.RadBtnCsSourceFile.Location = New System.Drawing.Point(6, 65)
        Me.RadBtnCsSourceFile.Name = "RadBtnCsSourceFile"
        Me.RadBtnCsSourceFile.Size = New System.Drawing.Size(41, 17)
        Me.RadBtnCsSourceFile.TabIndex = 2
        Me.RadBtnCsSourceFile.Text = "File"
        Me.RadBtnCsSourceFile.UseVisualStyleBackColor = True
        '
        'RadBtnCsSourceChip
        '
        Me.RadBtnCsSourceChip.AutoSize = True
        Me.RadBtnCsSourceChip.Location = New System.Drawing.Point(6, 42)
        Me.RadBtnCsSourceChip.Name = "RadBtnCsSourceChip"
        Me.RadBtnCsSourceChip.Size = New System.Drawing.Size(146, 17)
        Me.RadBtnCsSourceChip.TabIndex = 1
        Me.RadBtnCsSourceChip.Text = "Chip Non-Volatile Memory"
        Me.RadBtnCsSourceChip.UseVisualStyleBackColor = True
        '
        'DlgFileOpenCsSource
        '
        '
        'PTestFwConnectionSettings
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(427, 386)
        Me.ControlBox = False
        Me.Controls.Add(Me.GroupBoxCsSettings)
        Me.Controls.Add(Me.BtnPtFwBrowse)
        Me.Controls.Add(Me.TextBoxPtestFw)
        Me.Controls.Add(Me.LblPtestFw)
        Me.Controls.Add(Me.BtnCancel)
        Me.Controls.Add(Me.BtnOk)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PTestFwConnectionSettings"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "DRANEBEX101x Connection Settings"
        Me.GroupBoxCsSettings.ResumeLayout(False)
        Me.GroupBoxOtauCs.ResumeLayout(False)
        Me.GroupBoxOtauCs.PerformLayout()
        Me.GroupBoxFlashPios.ResumeLayout(False)
        Me.GroupBoxFlashPios.PerformLayout()
        CType(Me.NumberUpDownFlashMisoPio, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumberUpDownFlashClockPio, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumUpDownDranebexOtauVer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBoxCsSourceFile.ResumeLayout(False)
        Me.GroupBoxCsSourceFile.PerformLayout()
        Me.GroupBoxNvmType.ResumeLayout(False)
        Me.GroupBoxNvmType.PerformLayout()
        Me.GroupBoxCsSource.ResumeLayout(False)
        Me.GroupBoxCsSource.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents BtnCancel As System.Windows.Forms.Button
    Friend WithEvents BtnOk As System.Windows.Forms.Button
    Friend WithEvents LblPtestFw As System.Windows.Forms.Label
    Friend WithEvents TextBoxPtestFw As System.Windows.Forms.TextBox
    Friend WithEvents BtnPtFwBrowse As System.Windows.Forms.Button
    Friend WithEvents DlgFileOpenPtestFw As System.Windows.Forms.OpenFileDialog
    Friend WithEvents GroupBoxCsSettings As System.Windows.Forms.GroupBox
    Friend WithEvents RadBtnCsSourcePtest As System.Windows.Forms.RadioButton
    Friend WithEvents RadBtnCsSourceChip As System.Windows.Forms.RadioButton
    Friend WithEvents RadBtnCsSourceFile As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBoxCsSource As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBoxNvmType As System.Windows.Forms.GroupBox
    Friend WithEvents RadBtnNvmTypeSpiFlash As System.Windows.Forms.RadioButton
    Friend WithEvents RadBtnNvmTypeEEPROM As System.Windows.Forms.RadioButton
    Friend WithEvents BtnCsSourceFileBrowse As System.Windows.Forms.Button
    Friend WithEvents TextBoxCsSourceFile As System.Windows.Forms.TextBox
    Friend WithEvents DlgFileOpenCsSource As System.Windows.Forms.OpenFileDialog
    Friend WithEvents GroupBoxCsSourceFile As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBoxOtauCs As System.Windows.Forms.GroupBox
    Friend WithEvents RadBtnOtauAppOffset As System.Windows.Forms.RadioButton
    Friend WithEvents RadBtnOtauDranebexVer As System.Windows.Forms.RadioButton
    Friend WithEvents RadBtnOtauCsDisabled As System.Windows.Forms.RadioButton
    Friend WithEvents TextBoxOtauAppOffset As System.Windows.Forms.TextBox
    Friend WithEvents NumUpDownDranebexOtauVer As System.Windows.Forms.NumericUpDown
    Friend WithEvents GroupBoxFlashPios As System.Windows.Forms.GroupBox
    Friend WithEvents LblFlashClockPio As System.Windows.Forms.Label
    Friend WithEvents LblFlashMisoPio As System.Windows.Forms.Label
    Friend WithEvents ChkBoxUseDefaultFlashPios As System.Windows.Forms.CheckBox
    Friend WithEvents NumberUpDownFlashMisoPio As System.Windows.Forms.NumericUpDown
    Friend WithEvents NumberUpDownFlashClockPio As System.Windows.Forms.NumericUpDown
End Class
