' Windows Forms dialog in which the user picks an SPI transport reported by
' uEnergyTest.uetGetTransports and sets up an optional serial tester interface; the choices are
' exposed through ITransport and the TesterIf properties. On Load it fills the transport list,
' then the COM port list, binds the baud and protocol lists, and only then restores saved choices
' from the current user's registry, because restoring matches stored text against items already in
' the lists. Clicking OK writes the current choices back under the same keys. mSPIPorts maps each
' name shown in ComboSpiPorts to its transport string, which Trans returns.
Imports TELDEDOR.HostTools.Common.Transport

Partial Public Class ConnectionSettings
    Implements TELDEDOR.HostTools.Common.Transport.ITransport

    Private Const APP_TOP_REG_KEY_PATH As String = "Software\TELDEDOR\DRANEBEX10xx Tools\BradeRel"
    ''' <summary>
    ''' Connection and tester settings are kept in two sibling subkeys under the same application
    ''' key in HKEY_CURRENT_USER.
    ''' </summary>
    Private Const CONN_SETTINGS_REG_KEY_PATH As String = APP_TOP_REG_KEY_PATH & "\Connection Settings"
    Private Const CONN_SPI_TRANS_REG_VALUE_NAME As String = "SPI Transport"

    Private Const TESTER_IF_SETTINGS_REG_KEY_PATH As String = APP_TOP_REG_KEY_PATH & "\Tester Interface"
    Private Const TESTER_IF_ENABLED_REG_VALUE_NAME As String = "Enabled"
    Private Const TESTER_IF_PORT_REG_VALUE_NAME As String = "COM Port"
    Private Const TESTER_IF_BAUD_REG_VALUE_NAME As String = "Baud Rate"
    Private Const TESTER_IF_PROTOCOL_REG_VALUE_NAME As String = "Protocol"

    ''' <summary>
    ''' Display name to transport string. It is filled by GetAvailableSpiPorts, and its keys become
    ''' the ComboSpiPorts items, so Trans can only resolve names that are in this dictionary.
    ''' </summary>
    Private ReadOnly mSPIPorts As New Dictionary(Of String, String)

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Public ReadOnly Property BaudRate() As UInteger Implements TELDEDOR.HostTools.Common.Transport.ITransport.BaudRate
        Get
            ' Always 0, whatever is selected in the dialog.
            Return 0
        End Get
    End Property

    Public ReadOnly Property IPAddress() As System.Net.IPAddress Implements TELDEDOR.HostTools.Common.Transport.ITransport.IPAddress
        Get
            ' Always the address 0.0.0.0.
            Return New System.Net.IPAddress(0)
        End Get
    End Property

    Public ReadOnly Property Port() As String Implements TELDEDOR.HostTools.Common.Transport.ITransport.Port
        Get
            Return Me.ComboSpiPorts.Text
        End Get
    End Property

    Public ReadOnly Property Trans() As String Implements TELDEDOR.HostTools.Common.Transport.ITransport.Trans
        Get
            Dim portName As String = Me.ComboSpiPorts.Text
            ' The Dictionary indexer throws KeyNotFoundException when the combo text is not a key,
            ' for example when no transports were found and the text is empty.
            Return Me.mSPIPorts(portName)
        End Get
    End Property

    Public ReadOnly Property Type() As TELDEDOR.HostTools.Common.Transport.TransportTypes Implements TELDEDOR.HostTools.Common.Transport.ITransport.Type
        Get
            ' Always TRANS_USB, whichever transport is selected.
            Return TransportTypes.TRANS_USB
        End Get
    End Property

    Public ReadOnly Property TesterIfEnabled() As Boolean
        Get
            Return ChkBoxTesterIfEnable.Checked
        End Get
    End Property

    Public ReadOnly Property TesterIfPort() As String
        Get
            Return ComboTesterPort.Text
        End Get
    End Property

    Public ReadOnly Property TesterIfBaud() As UInteger
        Get
            ' Items come from UetTesterInterface.BaudRates. With nothing selected, CUInt(Nothing)
            ' gives 0.
            Return CUInt(ComboBoxTesterBaud.SelectedItem)
        End Get
    End Property

    Public ReadOnly Property TesterIfProtocol() As UetTesterInterface.UartProtocol
        Get
            ' The items are the boxed enum values from Enum.GetValues, so the cast unboxes the
            ' selected value directly.
            Return CType(ComboBoxTesterProtocol.SelectedItem, UetTesterInterface.UartProtocol)
        End Get
    End Property

    Private Sub LoadSpiPorts()
        ComboSpiPorts.Items.Clear()
        Me.GetAvailableSpiPorts()
        ' With no transports the combo and the OK button are disabled, so settings cannot be saved
        ' without a transport.
        ComboSpiPorts.Enabled = mSPIPorts.Count > 0

        If mSPIPorts.Count = 0 Then
            MsgBox("No transports found", MsgBoxStyle.Critical)
            Me.BtnOk.Enabled = False
        Else
            For Each P As String In Me.mSPIPorts.Keys
                ComboSpiPorts.Items.Add(P)
            Next

            ' Selecting the first item gives Port and Trans a valid key straight away.
            ' GetSettingsFromRegistry may replace this choice afterwards.
            ComboSpiPorts.SelectedIndex = 0
        End If
    End Sub

    Private Sub LoadComPorts()
        ComboTesterPort.Items.Clear()
        SerialPortUtil.AddAvailablePorts(ComboTesterPort)

        If ComboTesterPort.Items.Count > 0 Then
            ComboTesterPort.SelectedIndex = 0
        ElseIf ChkBoxTesterIfEnable.Checked Then
            ChkBoxTesterIfEnable.Checked = False
            MsgBox("No available serial ports found. Tester Interface Mode disabled.", MsgBoxStyle.Information)
        End If
    End Sub

    Private Sub ConnectionSettings_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The lists must be populated before GetSettingsFromRegistry runs, since the stored values
        ' are matched against the existing items.
        LoadSpiPorts()
        LoadComPorts()

        ComboBoxTesterBaud.DataSource = UetTesterInterface.BaudRates
        ComboBoxTesterProtocol.DataSource = [Enum].GetValues(GetType(UetTesterInterface.UartProtocol))

        ' Get Settings from Registry
        GetSettingsFromRegistry()
    End Sub

    Private Sub GetAvailableSpiPorts()

        ' A list of Spi Ports is read from the uEnergy Top DLL uetGetTransports API
        Dim maxTransStringSize As UInt16 = 256
        ' Buffers start at 256 characters of capacity for the comma-separated key and value
        ' strings.
        Dim transKeys As New Text.StringBuilder(maxTransStringSize)
        Dim transVals As New Text.StringBuilder(maxTransStringSize)
        Dim n As UInt16 = 0
        ' Find the sizes of the transKeys and transValues
        Dim retVal As Integer = uEnergyTest.uetGetTransports(maxTransStringSize, transKeys, transVals, n)
        ' If the first call fails and maxTransStringSize is still positive, both buffers are
        ' resized to that value and the call is repeated once.
        If retVal <> 0 AndAlso maxTransStringSize > 0 Then
            transKeys.Capacity = maxTransStringSize
            transVals.Capacity = maxTransStringSize
            ' The transKeys and transValues buffers are large enough now
            retVal = uEnergyTest.uetGetTransports(maxTransStringSize, transKeys, transVals, n)
        End If

        ' Retrieve the transports into the collection
        If retVal = 0 AndAlso n > 0 Then
            ' The transport keys are all on a single CSV string which we must parse
            Dim keys() As String = transKeys.ToString.Split(New Char() {","c}, n, StringSplitOptions.RemoveEmptyEntries)
            ' The transport values are all on a single CSV string which we must parse
            Dim vals() As String = transVals.ToString.Split(New Char() {","c}, n, StringSplitOptions.RemoveEmptyEntries)

            ' We now have separated keys and values arrays
            ' Populate the transports collection with updated transports from the top DLL
            With Me.mSPIPorts
                .Clear()
                ' Keys and values are paired by index. Add throws ArgumentException if a key
                ' appears twice.
                For i As Integer = 0 To n - 1
                    ' Add/Create the Transport entries from the top DLL as needed
                    .Add(keys(i), vals(i))
                Next
            End With
        End If
    End Sub


    Private Sub BtnOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnOk.Click
        ' Save setting to the Registry
        UpdateRegistry()
    End Sub

    Private Sub UpdateRegistry()
        ' CreateSubKey opens the key, or creates it if it is missing.
        Dim regKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(CONN_SETTINGS_REG_KEY_PATH)
        If Not regKey Is Nothing Then
            regKey.SetValue(CONN_SPI_TRANS_REG_VALUE_NAME, ComboSpiPorts.Text)
            regKey.Close()
        End If
        ' Save tester interface settings to Registry
        regKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(TESTER_IF_SETTINGS_REG_KEY_PATH)
        If Not regKey Is Nothing Then
            ' A Boolean is stored as its text "True" or "False", which CBool reads back in
            ' GetSettingsFromRegistry.
            regKey.SetValue(TESTER_IF_ENABLED_REG_VALUE_NAME, ChkBoxTesterIfEnable.Checked)
            regKey.SetValue(TESTER_IF_PORT_REG_VALUE_NAME, ComboTesterPort.Text)
            ' Baud and protocol are stored as their display text, so on load they are matched with
            ' FindStringExact rather than parsed.
            regKey.SetValue(TESTER_IF_BAUD_REG_VALUE_NAME, ComboBoxTesterBaud.Text)
            regKey.SetValue(TESTER_IF_PROTOCOL_REG_VALUE_NAME, ComboBoxTesterProtocol.Text)
            regKey.Close()
        End If
    End Sub


    Private Sub GetSettingsFromRegistry()
        Dim regKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(CONN_SETTINGS_REG_KEY_PATH)
        If Not regKey Is Nothing Then
            ' Get SPI Port settings
            Dim spiPortName As String = regKey.GetValue(CONN_SPI_TRANS_REG_VALUE_NAME, "").ToString()
            ' A stored name that is no longer offered is ignored, and the first transport stays
            ' selected. A missing value reads as an empty string.
            If ComboSpiPorts.Items.Contains(spiPortName) Then
                ComboSpiPorts.SelectedIndex = ComboSpiPorts.Items.IndexOf(spiPortName)
            End If
            regKey.Close()
        End If

        ' Get tester interface settings
        regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(TESTER_IF_SETTINGS_REG_KEY_PATH)
        If Not regKey Is Nothing Then
            ' Setting Checked raises CheckedChanged, which reloads the COM ports when the box is
            ' checked and enables or disables the group box to match. The current state is the
            ' default when no value is stored.
            ChkBoxTesterIfEnable.Checked = CBool(regKey.GetValue(TESTER_IF_ENABLED_REG_VALUE_NAME, ChkBoxTesterIfEnable.Checked))
            If (ComboTesterPort.Items.Count > 0) Then
                ' FindStringExact returns -1 when the stored port is not listed. In that case the
                ' code falls back to the first port.
                ComboTesterPort.SelectedIndex = ComboTesterPort.FindStringExact(regKey.GetValue(TESTER_IF_PORT_REG_VALUE_NAME, ComboTesterPort.Text).ToString())
                If (ComboTesterPort.SelectedIndex = -1) Then
                    ComboTesterPort.SelectedIndex = 0
                End If
            End If
            ComboBoxTesterBaud.SelectedIndex = ComboBoxTesterBaud.FindStringExact(regKey.GetValue(TESTER_IF_BAUD_REG_VALUE_NAME, ComboBoxTesterBaud.Text).ToString())
            If (ComboBoxTesterBaud.SelectedIndex = -1) Then
                ComboBoxTesterBaud.SelectedIndex = 0
            End If
            ComboBoxTesterProtocol.SelectedIndex = ComboBoxTesterProtocol.FindStringExact(regKey.GetValue(TESTER_IF_PROTOCOL_REG_VALUE_NAME, ComboBoxTesterProtocol.Text).ToString())
            If (ComboBoxTesterProtocol.SelectedIndex = -1) Then
                ComboBoxTesterProtocol.SelectedIndex = 0
            End If
            regKey.Close()
        End If
    End Sub

    ''' <summary>
    ''' Re-enumerating on check keeps the port list current. The group box always follows the
    ''' checkbox state.
    ''' </summary>
    Private Sub ChkBoxTesterIfEnable_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkBoxTesterIfEnable.CheckedChanged
        If ChkBoxTesterIfEnable.Checked Then
            LoadComPorts()
        End If
        GroupBoxTesterIf.Enabled = ChkBoxTesterIfEnable.Checked
    End Sub

    Private Sub ComboSpiPorts_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboSpiPorts.DropDown
        ' LoadSpiPorts resets the selection to index 0, so the current text is captured first. If
        ' that port has gone, the first item stays selected.
        Dim comPort = ComboSpiPorts.Text
        LoadSpiPorts()
        ' restore the com port (if we keep the same item selected in the drop down list, we won't get a SelectedIndexChanged event).
        Dim comPortIndex = ComboSpiPorts.FindStringExact(comPort)
        If comPortIndex > -1 Then
            Me.ComboSpiPorts.SelectedIndex = comPortIndex
        End If
    End Sub

    Private Sub ComboTesterPort_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboTesterPort.DropDown
        ' LoadComPorts also selects index 0 when ports exist, so the previous text is saved before
        ' the refresh and looked up again afterwards.
        Dim comPort = ComboTesterPort.Text
        LoadComPorts()
        ' restore the com port (if we keep the same item selected in the drop down list, we won't get a SelectedIndexChanged event).
        Dim comPortIndex = ComboTesterPort.FindStringExact(comPort)
        If (comPortIndex > -1) Then
            Me.ComboTesterPort.SelectedIndex = comPortIndex
        End If
    End Sub
End Class
