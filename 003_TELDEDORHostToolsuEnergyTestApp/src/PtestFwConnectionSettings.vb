' Provides a Windows Forms dialog that collects the settings for running a test firmware image.
' These are the firmware file and where device configuration comes from: the firmware itself, chip
' memory of a chosen type, or a file. They also include an optional OTAU application version or
' offset and optional flash PIO numbers. It satisfies ITransport by forwarding connection details
' to a ConnectionSettings object supplied by the caller. On load it fills defaults, derives a
' per-version registry path from install.ver, then replaces those defaults with any values stored
' under the current user's key. OK validates the controls and writes every setting back to that
' key, while the CheckedChanged handlers keep the backing fields and the enabled groups in step
' with the controls.
Imports TELDEDOR.HostTools.Common.Transport
Imports TELDEDOR.HostTools.UeOtauImgClr
Imports System.Net
Imports System.Windows.Forms.Application
Imports System.Text.RegularExpressions
Imports System.IO
Imports Microsoft.Win32
Imports System.Globalization

Public Class PTestFwConnectionSettings
    Implements ITransport
    ''' <summary>
    ''' Registry paths are relative to HKEY_CURRENT_USER; the settings key is this root plus a fixed
    ''' subkey, and Load appends a version subkey to it.
    ''' </summary>
    Private Const APP_TOP_REG_KEY_PATH As String = "Software\TELDEDOR\DRANEBEX10xx Tools\BradeRel"
    ''' <summary>
    ''' Read from the application startup folder; its first line picks the version subkey under
    ''' which settings are stored.
    ''' </summary>
    Private Const INSTALL_VERSION_FILE_NAME As String = "install.ver"
    Private Const PTEST_SETTINGS_REG_KEY_PATH As String = APP_TOP_REG_KEY_PATH & "\" & "Ptest Settings"

    ''' <summary>
    ''' Value names under the per-version settings key; UpdateRegistry and GetSettingsFromRegistry
    ''' must use identical names, so renaming one leaves previously stored values unread.
    ''' </summary>
    Private Const PTEST_FW_REG_VALUE_NAME As String = "Firmware"
    Private Const PTEST_CS_SOURCE_VALUE_NAME As String = "CS Source"
    Private Const PTEST_NVM_TYPE_VALUE_NAME As String = "NVM Type"
    Private Const PTEST_CS_SOURCE_FILE_VALUE_NAME As String = "CS Source File"
    Private Const PTEST_CS_OTAU_APP_OPTION_NAME As String = "OTAU App CS Option"
    Private Const PTEST_CS_OTAU_APP_DRANEBEX_VER_NAME As String = "OTAU App TELDEDOR Version"
    Private Const PTEST_CS_OTAU_APP_OFFSET_NAME As String = "OTAU App Offset"
    Private Const PTEST_CS_FLASH_DEFAULT_PIOS_OPTION_NAME As String = "Use Default Flash PIOs"
    Private Const PTEST_CS_FLASH_CLOCK_PIO_OPTION_NAME As String = "Flash CLOCK PIO"
    Private Const PTEST_CS_FLASH_MISO_PIO_OPTION_NAME As String = "Flash MISO PIO"

    ''' <summary>
    ''' Looked for in the application startup folder and used until a stored or browsed path
    ''' replaces it.
    ''' </summary>
    Private Const DEFAULT_PTEST_FIRMWARE_FILE As String = "ptest_DRANEBEX101x.xbv"

    Public Enum CsSource_t
        PTEST
        CHIP_NVM
        FILE
    End Enum

    ''' <summary>
    ''' Starts at 1, so SPI_FLASH is 2; the registry stores the member name rather than the number.
    ''' </summary>
    Public Enum NvmType_t
        EEPROM = 1
        SPI_FLASH
    End Enum

    Public Enum OtauAppCsOption_t
        DISABLED
        DRANEBEX_VER
        APP_OFFSET
    End Enum

    ''' <summary>
    ''' These fields mirror the radio buttons and checkbox; the CheckedChanged handlers write them
    ''' and the Update...Control methods push them back onto the controls.
    ''' </summary>
    Private mCsSource As CsSource_t = CsSource_t.PTEST
    Private mNvmType As NvmType_t = NvmType_t.EEPROM
    Private mOtauAppCsOption As OtauAppCsOption_t = OtauAppCsOption_t.DISABLED
    Private mUseDefaultFlashPios As Boolean = True

    Private mConnectionSettings As ConnectionSettings

    Private mPtestFirmwarePath As String
    'The path to the regkey containing the Ptest settings
    Private mPtestSettingsRegKeyPath As String
    Private mCsImagePath As String = ""

    ''' <summary>
    ''' Only the reference is kept; the ITransport properties read through it on every call, so
    ''' later changes to that object are seen here.
    ''' </summary>
    Public Sub New(ByRef connectionSettings As ConnectionSettings)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        mConnectionSettings = connectionSettings
    End Sub


#Region "ITransport members"

    ''' <summary>
    ''' No baud rate applies to this transport; UInteger.MinValue is 0.
    ''' </summary>
    ReadOnly Property BaudRate() As UInteger Implements TELDEDOR.HostTools.Common.Transport.ITransport.BaudRate
        Get
            Return UInteger.MinValue
        End Get
    End Property

    ReadOnly Property IPAddress() As System.Net.IPAddress Implements TELDEDOR.HostTools.Common.Transport.ITransport.IPAddress
        Get
            Return mConnectionSettings.IPAddress
        End Get
    End Property

    ReadOnly Property Port() As String Implements TELDEDOR.HostTools.Common.Transport.ITransport.Port
        Get
            Return mConnectionSettings.Port
        End Get
    End Property

    ReadOnly Property Trans() As String Implements TELDEDOR.HostTools.Common.Transport.ITransport.Trans
        Get
            Return mConnectionSettings.Trans
        End Get
    End Property

    ReadOnly Property Type() As TELDEDOR.HostTools.Common.Transport.TransportTypes Implements TELDEDOR.HostTools.Common.Transport.ITransport.Type
        Get
            Return mConnectionSettings.Type
        End Get
    End Property

#End Region

#Region "Public methods and properties"

    ReadOnly Property PtestFirmwareFile() As String
        Get
            Return mPtestFirmwarePath
        End Get
    End Property

    ReadOnly Property DeviceConfigSource() As CsSource_t
        Get
            Return mCsSource
        End Get
    End Property

    ReadOnly Property DeviceNvmType() As NvmType_t
        Get
            Return mNvmType
        End Get
    End Property

    ReadOnly Property CsSourceFile() As String
        Get
            Return mCsImagePath
        End Get
    End Property

    ReadOnly Property OtauAppCsOption() As OtauAppCsOption_t
        Get
            Return mOtauAppCsOption
        End Get
    End Property

    ''' <summary>
    ''' Read live from the numeric control rather than from a field, and the Decimal is narrowed to
    ''' UInt16.
    ''' </summary>
    ReadOnly Property OtauDranebexVersion() As UInt16
        Get
            Return NumUpDownDranebexOtauVer.Value
        End Get
    End Property

    ReadOnly Property OtauAppOffsetBytes() As UInt32
        Get
            ' Parses the text box as base 16 on each read, e.g. "2000" gives 8192;
            ' ValidateControls checks this text only when the offset option is selected.
            Return Convert.ToUInt32(TextBoxOtauAppOffset.Text, 16)
        End Get
    End Property

    ReadOnly Property UseDefaultFlashPios() As Boolean
        Get
            Return mUseDefaultFlashPios
        End Get
    End Property

    ReadOnly Property FlashClockPio() As Byte
        Get
            Return NumberUpDownFlashClockPio.Value
        End Get
    End Property

    ReadOnly Property FlashMisoPio() As Byte
        Get
            Return NumberUpDownFlashMisoPio.Value
        End Get
    End Property
#End Region

#Region "Form controls event handlers"

    Private Sub PTestFwConnectionSettings_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Get the top level registry key path for the Ptest settings
        If mPtestSettingsRegKeyPath Is Nothing Then
            ' Fallback subkey, kept when install.ver is missing, unreadable or not in the
            ' four-part form. The Nothing check means the path is worked out only once per
            ' instance.
            mPtestSettingsRegKeyPath = PTEST_SETTINGS_REG_KEY_PATH & "\3.1.0\"

            ' Use the current application version from the install.ver file, if
            ' possible, else use the default application version
            Dim fs As StreamReader
            Dim verString As String
            Try
                fs = File.OpenText(Application.StartupPath & "\" & INSTALL_VERSION_FILE_NAME)
                verString = fs.ReadLine()
                fs.Close()
                Dim rxVerNum As Regex = New Regex("^(\d+\.\d+\.\d+)\.\d+$")
                If verString IsNot Nothing AndAlso rxVerNum.IsMatch(verString) Then
                    mPtestSettingsRegKeyPath = PTEST_SETTINGS_REG_KEY_PATH & "\" _
                        & rxVerNum.Replace(verString, "$1") & "\"
                End If
            Catch
                ' Do nothing, the default registry key path will be used if 
                ' the install.ver file does not exist or can't be accessed
                ' or can't be validated against regular expression
            End Try
        End If

        ' Defaults set here are what GetSettingsFromRegistry falls back to for any value that is
        ' not stored.
        mPtestFirmwarePath = Application.StartupPath & Path.DirectorySeparatorChar & DEFAULT_PTEST_FIRMWARE_FILE
        TextBoxPtestFw.Text = Common.Dialogs.Utils.FitPathToControl(TextBoxPtestFw, mPtestFirmwarePath)
        DlgFileOpenPtestFw.InitialDirectory = Application.StartupPath ' Start point for file browse
        DlgFileOpenPtestFw.Filter = "XBV files (*.xbv)|*.xbv"

        DlgFileOpenCsSource.InitialDirectory = Application.StartupPath ' Start point for file browse
        DlgFileOpenCsSource.Filter = "XUV files (*.xuv)|*.xuv|IMG files (*.img)|*.img|KEYR files (*.keyr)|*.keyr"

        ' Setting a radio button raises its CheckedChanged handler when its state changes, which
        ' enables or disables the dependent groups even before stored settings are read.
        UpdateCsSourceControl()
        UpdateNvmTypeControl()
        UpdateOtauAppCsControl()

        ' The range must be set before any Value assignment, including the one from the registry
        ' below, because a NumericUpDown throws for values outside Minimum..Maximum.
        NumUpDownDranebexOtauVer.Minimum = CDec(UeOtauImg.GetMinDranebexOtauVersion())
        NumUpDownDranebexOtauVer.Maximum = CDec(UeOtauImg.GetMaxDranebexOtauVersion())
        NumUpDownDranebexOtauVer.Value = NumUpDownDranebexOtauVer.Maximum

        Dim dummy As UeOtauImg.ImageType
        Dim appSizeBytes, appOffsetBytes As UInt32
        ' Only the application offset is used; the image type and size outputs are discarded. The
        ' text box shows twice that offset in hex, e.g. a returned offset of 0x800 appears as
        ' "1000".
        UeOtauImg.GetDranebexOtauOffsets(NumUpDownDranebexOtauVer.Value, dummy, appSizeBytes, appOffsetBytes)
        TextBoxOtauAppOffset.Text = (appOffsetBytes * 2UI).ToString("X")

        ' Runs last so that stored values override every default set above.
        GetSettingsFromRegistry()
    End Sub

    Private Sub BtnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnOk.Click
        ' Clearing DialogResult keeps the modal dialog open so the user can correct the flagged
        ' control; settings are written only when validation passes.
        If Not ValidateControls() Then
            Me.DialogResult = Windows.Forms.DialogResult.None
        Else
            UpdateRegistry()
        End If
    End Sub

    Private Sub UpdateRegistry()
        ' CreateSubKey opens the key or creates it if absent, so the first successful OK creates
        ' the per-version key.
        Dim rk As RegistryKey = Registry.CurrentUser.CreateSubKey(mPtestSettingsRegKeyPath)
        If rk IsNot Nothing Then
            ' Enums and the Boolean are saved as their names, e.g. "SPI_FLASH" or "True", matching
            ' the Enum.Parse and Convert.ToBoolean calls that read them back. Decimal control
            ' values are not integers, so they are stored as strings.
            rk.SetValue(PTEST_FW_REG_VALUE_NAME, mPtestFirmwarePath)
            rk.SetValue(PTEST_CS_SOURCE_VALUE_NAME, mCsSource.ToString())
            rk.SetValue(PTEST_NVM_TYPE_VALUE_NAME, mNvmType.ToString())
            rk.SetValue(PTEST_CS_SOURCE_FILE_VALUE_NAME, mCsImagePath)
            rk.SetValue(PTEST_CS_OTAU_APP_OPTION_NAME, mOtauAppCsOption.ToString)
            rk.SetValue(PTEST_CS_OTAU_APP_DRANEBEX_VER_NAME, NumUpDownDranebexOtauVer.Value)
            rk.SetValue(PTEST_CS_OTAU_APP_OFFSET_NAME, TextBoxOtauAppOffset.Text)
            rk.SetValue(PTEST_CS_FLASH_DEFAULT_PIOS_OPTION_NAME, mUseDefaultFlashPios.ToString)
            rk.SetValue(PTEST_CS_FLASH_CLOCK_PIO_OPTION_NAME, NumberUpDownFlashClockPio.Value)
            rk.SetValue(PTEST_CS_FLASH_MISO_PIO_OPTION_NAME, NumberUpDownFlashMisoPio.Value)
            rk.Close()
        End If
    End Sub

    Private Sub GetSettingsFromRegistry()
        ' OpenSubKey returns Nothing when the key has never been written, in which case every
        ' default from Load stays in place.
        Dim rk As RegistryKey = Registry.CurrentUser.OpenSubKey(mPtestSettingsRegKeyPath)
        ' Each GetValue passes the current value as its default, so a value missing from the key
        ' leaves that setting unchanged.
        If rk IsNot Nothing Then

            ' Ptest Firmware
            mPtestFirmwarePath = rk.GetValue(PTEST_FW_REG_VALUE_NAME, mPtestFirmwarePath).ToString
            TextBoxPtestFw.Text = Common.Dialogs.Utils.FitPathToControl(TextBoxPtestFw, mPtestFirmwarePath)
            ' Browsing for firmware then starts in the stored file's folder.
            DlgFileOpenPtestFw.InitialDirectory = Path.GetDirectoryName(mPtestFirmwarePath)

            ' Configuration Source
            mCsSource = [Enum].Parse(GetType(CsSource_t), rk.GetValue(PTEST_CS_SOURCE_VALUE_NAME, mCsSource).ToString)
            ' Enum.Parse throws if the stored text is not a member name. Pushing the value to the
            ' radio buttons raises their handlers, which re-derive the field and the group
            ' enabling.
            UpdateCsSourceControl()
            mNvmType = [Enum].Parse(GetType(NvmType_t), rk.GetValue(PTEST_NVM_TYPE_VALUE_NAME, mNvmType).ToString)
            UpdateNvmTypeControl()
            mCsImagePath = rk.GetValue(PTEST_CS_SOURCE_FILE_VALUE_NAME, "").ToString
            TextBoxCsSourceFile.Text = Common.Dialogs.Utils.FitPathToControl(TextBoxCsSourceFile, mCsImagePath)
            ' An empty stored path means no source file, and the browse folder is left alone in
            ' that case.
            If mCsImagePath.Length > 0 Then DlgFileOpenCsSource.InitialDirectory = Path.GetDirectoryName(mCsImagePath)

            ' OTAU App Options
            mOtauAppCsOption = [Enum].Parse(GetType(OtauAppCsOption_t), rk.GetValue(PTEST_CS_OTAU_APP_OPTION_NAME, mOtauAppCsOption).ToString)
            UpdateOtauAppCsControl()
            ' Stored version and PIO numbers go through the controls' range checks, so a stored
            ' number outside the current Minimum..Maximum throws.
            NumUpDownDranebexOtauVer.Value = Convert.ToDecimal(rk.GetValue(PTEST_CS_OTAU_APP_DRANEBEX_VER_NAME, NumUpDownDranebexOtauVer.Value))
            TextBoxOtauAppOffset.Text = rk.GetValue(PTEST_CS_OTAU_APP_OFFSET_NAME, TextBoxOtauAppOffset.Text).ToString
            ' The default of True matches the field's initial value.
            mUseDefaultFlashPios = Convert.ToBoolean(rk.GetValue(PTEST_CS_FLASH_DEFAULT_PIOS_OPTION_NAME, True).ToString())
            ChkBoxUseDefaultFlashPios.Checked = mUseDefaultFlashPios
            NumberUpDownFlashClockPio.Value = Convert.ToDecimal(rk.GetValue(PTEST_CS_FLASH_CLOCK_PIO_OPTION_NAME, NumberUpDownFlashClockPio.Value))
            NumberUpDownFlashMisoPio.Value = Convert.ToDecimal(rk.GetValue(PTEST_CS_FLASH_MISO_PIO_OPTION_NAME, NumberUpDownFlashMisoPio.Value))
            ' Called explicitly because assigning Checked its current value raises no
            ' CheckedChanged event.
            UpdateFlashPioControls()

            rk.Close()
        End If
    End Sub

    Private Sub UpdateCsSourceControl()
        Select Case mCsSource
            Case CsSource_t.CHIP_NVM
                RadBtnCsSourceChip.Checked = True
            Case CsSource_t.FILE
                RadBtnCsSourceFile.Checked = True
            Case CsSource_t.PTEST
                RadBtnCsSourcePtest.Checked = True
        End Select
    End Sub

    Private Sub UpdateNvmTypeControl()
        Select Case mNvmType
            Case NvmType_t.EEPROM
                RadBtnNvmTypeEEPROM.Checked = True
            Case NvmType_t.SPI_FLASH
                RadBtnNvmTypeSpiFlash.Checked = True
        End Select
    End Sub

    Private Sub UpdateOtauAppCsControl()
        Select Case mOtauAppCsOption
            Case OtauAppCsOption_t.DISABLED
                RadBtnOtauCsDisabled.Checked = True
            Case OtauAppCsOption_t.DRANEBEX_VER
                RadBtnOtauDranebexVer.Checked = True
            Case OtauAppCsOption_t.APP_OFFSET
                RadBtnOtauAppOffset.Checked = True
        End Select
    End Sub

    Private Sub BtnPtFwBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnPtFwBrowse.Click
        If DlgFileOpenPtestFw.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ' The next browse starts in the chosen file's folder. The text box shows a form of the
            ' path fitted to its width, while the field keeps the full path that is saved and
            ' returned.
            DlgFileOpenPtestFw.InitialDirectory = Path.GetDirectoryName(DlgFileOpenPtestFw.FileName)
            mPtestFirmwarePath = DlgFileOpenPtestFw.FileName
            TextBoxPtestFw.Text = Common.Dialogs.Utils.FitPathToControl(TextBoxPtestFw, mPtestFirmwarePath)
        End If
    End Sub

    Private Sub BtnCsSourceFileBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCsSourceFileBrowse.Click
        If DlgFileOpenCsSource.ShowDialog() = Windows.Forms.DialogResult.OK Then
            DlgFileOpenCsSource.InitialDirectory = Path.GetDirectoryName(DlgFileOpenCsSource.FileName)
            mCsImagePath = DlgFileOpenCsSource.FileName
            TextBoxCsSourceFile.Text = Common.Dialogs.Utils.FitPathToControl(TextBoxCsSourceFile, mCsImagePath)
        End If
    End Sub

    Private Sub UpdateFlashPioControls()
        ' Flash PIO choices apply only when the OTAU group is enabled, the configuration comes
        ' from chip memory, that memory is SPI flash, and an OTAU option other than DISABLED is
        ' selected. For example, chip memory with EEPROM disables the group whatever the other
        ' choices are.
        GroupBoxFlashPios.Enabled = GroupBoxOtauCs.Enabled _
            AndAlso Object.Equals(mCsSource, CsSource_t.CHIP_NVM) _
            AndAlso Object.Equals(mNvmType, NvmType_t.SPI_FLASH) _
            AndAlso Not Object.Equals(mOtauAppCsOption, OtauAppCsOption_t.DISABLED)

        ' While the group is disabled, mUseDefaultFlashPios keeps its previous value and the
        ' individual PIO controls keep their last enabled state.
        If GroupBoxFlashPios.Enabled Then
            mUseDefaultFlashPios = ChkBoxUseDefaultFlashPios.Checked
            LblFlashClockPio.Enabled = Not mUseDefaultFlashPios
            NumberUpDownFlashClockPio.Enabled = Not mUseDefaultFlashPios
            LblFlashMisoPio.Enabled = Not mUseDefaultFlashPios
            NumberUpDownFlashMisoPio.Enabled = Not mUseDefaultFlashPios
        End If
    End Sub

    Private Sub RadBtnCsSource_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadBtnCsSourceFile.CheckedChanged, RadBtnCsSourceChip.CheckedChanged, RadBtnCsSourcePtest.CheckedChanged
        ' Reads whichever button is checked rather than the sender, so the unchecking and checking
        ' events of one change give the same result.
        If RadBtnCsSourcePtest.Checked Then
            mCsSource = CsSource_t.PTEST
        ElseIf RadBtnCsSourceChip.Checked Then
            mCsSource = CsSource_t.CHIP_NVM
        Else
            mCsSource = CsSource_t.FILE
        End If

        GroupBoxNvmType.Enabled = Object.Equals(mCsSource, CsSource_t.CHIP_NVM)
        GroupBoxCsSourceFile.Enabled = Object.Equals(mCsSource, CsSource_t.FILE)
        ' OTAU options are offered for chip-memory and file sources but not when configuration
        ' comes from the test firmware.
        GroupBoxOtauCs.Enabled = Object.Equals(mCsSource, CsSource_t.CHIP_NVM) Or Object.Equals(mCsSource, CsSource_t.FILE)
        UpdateFlashPioControls()

    End Sub

    Private Sub RadBtnNvmType_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadBtnNvmTypeSpiFlash.CheckedChanged, RadBtnNvmTypeEEPROM.CheckedChanged
        If RadBtnNvmTypeEEPROM.Checked Then
            mNvmType = NvmType_t.EEPROM
        Else
            mNvmType = NvmType_t.SPI_FLASH
        End If
        UpdateFlashPioControls()
    End Sub

    Private Sub RadBtnOtau_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadBtnOtauAppOffset.CheckedChanged, RadBtnOtauCsDisabled.CheckedChanged
        If RadBtnOtauCsDisabled.Checked Then
            mOtauAppCsOption = OtauAppCsOption_t.DISABLED
        ElseIf RadBtnOtauDranebexVer.Checked Then
            mOtauAppCsOption = OtauAppCsOption_t.DRANEBEX_VER
        Else
            mOtauAppCsOption = OtauAppCsOption_t.APP_OFFSET
        End If
        ' The version control is enabled only when its range holds more than one value, e.g.
        ' Minimum 3 and Maximum 3 leaves it disabled at that single value.
        NumUpDownDranebexOtauVer.Enabled = Object.Equals(mOtauAppCsOption, OtauAppCsOption_t.DRANEBEX_VER) AndAlso NumUpDownDranebexOtauVer.Minimum < NumUpDownDranebexOtauVer.Maximum
        TextBoxOtauAppOffset.Enabled = Object.Equals(mOtauAppCsOption, OtauAppCsOption_t.APP_OFFSET)
        UpdateFlashPioControls()
    End Sub

    Private Sub TextBoxOtauAppOffset_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBoxOtauAppOffset.KeyPress
        ' Allows hex digits and backspace only; every other key is swallowed by marking the event
        ' handled.
        e.Handled = Not Uri.IsHexDigit(e.KeyChar) And e.KeyChar <> vbBack
    End Sub

    Private Function ValidateControls() As Boolean
        Dim ctrlsValid As Boolean = True
        Dim offsetBytes As UInt32

        If mOtauAppCsOption = OtauAppCsOption_t.APP_OFFSET Then
            'Validate hex string entered into OTAU App Offset (bytes) text box
            If Not UInt32.TryParse(TextBoxOtauAppOffset.Text, NumberStyles.HexNumber, CultureInfo.CurrentCulture, offsetBytes) OrElse offsetBytes > 16777215 Then
                ctrlsValid = False
                MsgBox(String.Format("Invalid value for OTAU application offset. Must be hexadecimal, max value 0x{0:X}.", 16777215), MsgBoxStyle.Critical)
                TextBoxOtauAppOffset.Focus()
                TextBoxOtauAppOffset.SelectAll()
            End If
        End If

        'PIOs cannot be the same
        If ChkBoxUseDefaultFlashPios.Enabled AndAlso Not ChkBoxUseDefaultFlashPios.Checked Then
            If NumberUpDownFlashClockPio.Value = NumberUpDownFlashMisoPio.Value Then
                ctrlsValid = False
                MsgBox("Flash CLOCK and MISO PIO values cannot be the same.", MsgBoxStyle.Critical)
                NumberUpDownFlashClockPio.Focus()
                NumberUpDownFlashClockPio.[Select](0, NumberUpDownFlashClockPio.Text.Length)
            End If
        End If

        Return ctrlsValid
    End Function

    ''' <summary>
    ''' Recomputes the enabling so the individual PIO inputs follow the checkbox.
    ''' </summary>
    Private Sub ChkBoxUseDefaultFlashPios_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkBoxUseDefaultFlashPios.CheckedChanged
        UpdateFlashPioControls()
    End Sub

#End Region

End Class
