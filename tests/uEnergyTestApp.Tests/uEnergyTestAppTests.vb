Imports System.IO

Public Class uEnergyTestAppTests
    Inherits TestPanelTests(Of Testdialog, uEnergyTestControl)

    ''' <summary>
    ''' The sample ptest firmware lives beside the test binaries;
    ''' ColdResetReconnectAboutHelpAndClose renames it for a moment to make a reset fail, so every
    ''' firmware load depends on this exact path being present.
    ''' </summary>
    Private ReadOnly mFirmware As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Sample", "ptest_DRANEBEX101x.xbv")

    ''' <summary>Answers the connection dialogs as a user does: OK, with the sample ptest firmware.</summary>
    Private Function Accept(ByVal form As Form, ByVal text As String) As DialogResult
        If TypeOf form Is PTestFwConnectionSettings Then
            SetField(form, "mPtestFirmwarePath", mFirmware)
        End If
        Dim ok As Button = TryCast(Member(form, "BtnOk"), Button)
        If ok IsNot Nothing Then
            ok.PerformClick()
            Return DialogResult.None
        End If
        Return DialogResult.OK
    End Function

    ''' <summary>
    ''' The chip kind is passed through UENERGYTEST_CHIP, which is set before the Testdialog is
    ''' built. Pumping stops once the test list fills or the report mentions "failed", so a
    ''' connection that goes wrong also ends the wait.
    ''' </summary>
    Private Sub Start(ByVal chip As String)
        Environment.SetEnvironmentVariable("UENERGYTEST_CHIP", chip)
        mApp = New Testdialog()
        mControl = CType(Member(mApp, "uEnergyTestControl1"), uEnergyTestControl)
        Run(Sub()
                mApp.Show()
                PumpUntil(Function() List.Items.Count > 0 OrElse Report().Contains("failed"))
            End Sub, AddressOf Accept)
    End Sub

    <Fact>
    Public Sub StartNeedsTheEngineAndKeepsTheConnectionSettings()
        Dim reason As String = ""
        ' A fresh, empty temp directory becomes the working directory, so IsDllValid cannot find
        ' uEnergyTest.dll there. Switching back to mFolder, where the DLL exists, makes the second
        ' check pass.
        Environment.CurrentDirectory = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName
        Assert.False(uEnergyTestControl.IsDllValid(reason))
        Assert.Equal("File 'uEnergyTest.dll' not found.", reason)
        Environment.CurrentDirectory = mFolder
        Assert.True(uEnergyTestControl.IsDllValid(reason))

        ' The first dialog selects the second SPI port and the two-wire protocol and confirms. The
        ' second instance is cancelled but still reports those choices, so the settings outlive
        ' the dialog instance: index 1 reads back as "SPIPORT=1".
        Using settings As New ConnectionSettings()
            Run(Sub() settings.ShowDialog(), Function(form, text)
                                                 Dim spi As ComboBox = CType(Member(form, "ComboSpiPorts"), ComboBox)
                                                 Assert.Equal(New Object() {"USB SPI (0)", "USB SPI (1)"}, spi.Items.Cast(Of Object)())
                                                 spi.SelectedIndex = 1
                                                 CType(Member(form, "ComboBoxTesterProtocol"), ComboBox).SelectedItem = UetTesterInterface.UartProtocol.TWO_WIRE
                                                 CType(Member(form, "BtnOk"), Button).PerformClick()
                                                 Return DialogResult.None
                                             End Function)
        End Using
        Using again As New ConnectionSettings()
            Run(Sub() again.ShowDialog(), Function(form, text) DialogResult.Cancel)
            Assert.Equal("SPITRANS=USB SPIPORT=1", again.Trans)
            Assert.Equal(UetTesterInterface.UartProtocol.TWO_WIRE, again.TesterIfProtocol)
        End Using

        Start("102x")
        Assert.Equal("uEnergyTestApp - Test Command Mode", mApp.Text)
        Shutdown(mApp)

        ' Launches the built executable and scripts a mouse click into the window named exactly
        ' "Cancel", checking that the real program starts and can be dismissed.
        Assert.True(StartAndAct(mFolder, "uEnergyTestApp.exe", "search --sync --onlyvisible --name ""^Cancel$"" sleep 1 mousemove --window %1 5 5 click 1"))
    End Sub

    <Fact>
    Public Sub ConnectingReportsTheFirmwareOfEachKindOfChip()
        Start("102x")
        Assert.Contains("DRANEBEX102x (Hardware ID 0x0036)", Report())
        Assert.Contains("  Build Info = uci_fw build=4321", Report())
        Assert.Contains("  UCI API Version = 0x0102", Report())
        Assert.Contains("CRYSTAL OFFSET CALC", List.Items.Cast(Of TestBase)().Select(Function(t) t.Name))
        Shutdown(mApp)

        Environment.SetEnvironmentVariable("UENERGYTEST_CHIP", "101x")
        mApp = New Testdialog()
        mControl = CType(Member(mApp, "uEnergyTestControl1"), uEnergyTestControl)
        ' Collects the messages raised by the first OK attempt on the ptest settings form.
        Dim refused As New List(Of String)
        Run(Sub()
                mApp.Show()
                PumpUntil(Function() List.Items.Count > 0)
            End Sub,
            Function(form, text)
                Dim settings As PTestFwConnectionSettings = TryCast(form, PTestFwConnectionSettings)
                ' The refusal path runs only for the first settings form; every other dialog, and
                ' any later settings form, is simply accepted.
                If settings Is Nothing OrElse refused.Count > 0 Then Return Accept(form, text)
                Dim version As NumericUpDown = CType(Member(form, "NumUpDownDranebexOtauVer"), NumericUpDown)
                Assert.Equal(5D, version.Minimum)
                Assert.Equal(7D, version.Maximum)
                Assert.Equal("2000", CType(Member(form, "TextBoxOtauAppOffset"), TextBox).Text)
                CType(Member(form, "RadBtnCsSourceChip"), RadioButton).Checked = True
                CType(Member(form, "RadBtnNvmTypeSpiFlash"), RadioButton).Checked = True
                CType(Member(form, "RadBtnOtauDranebexVer"), RadioButton).Checked = True
                CType(Member(form, "ChkBoxUseDefaultFlashPios"), CheckBox).Checked = False
                CType(Member(form, "NumberUpDownFlashClockPio"), NumericUpDown).Value = 5
                CType(Member(form, "NumberUpDownFlashMisoPio"), NumericUpDown).Value = 5
                ' With CLOCK and MISO both at 5, OK raises a message, which is answered and
                ' captured while the form stays open. MISO is then set to 6 so the following
                ' Accept succeeds.
                refused.AddRange(Run(Sub() CType(Member(form, "BtnOk"), Button).PerformClick(), Function(f, t) DialogResult.OK))
                CType(Member(form, "NumberUpDownFlashMisoPio"), NumericUpDown).Value = 6
                Return Accept(form, text)
            End Function)
        Assert.Equal(New String() {"Flash CLOCK and MISO PIO values cannot be the same."}, refused)
        Assert.Contains("  Using OTAU App CS", Report())
        Assert.Contains("  Using flash PIO overrides: CLOCK=5, MISO=6", Report())
        Assert.Contains("  CS Source Version ID = 4 (0x0004)", Report())
        Assert.Contains("ptest firmware loaded", Report())
        Assert.Contains("  Build ID = 2345 (0x0929)", Report())
        Assert.Contains("  API Version = 0x00010001", Report())
        Shutdown(mApp)

        ' Accept does not touch the PIO controls, so seeing CLOCK=5, MISO=6 again after a restart
        ' shows the overrides were stored between runs.
        Start("101x")
        Assert.Contains("  Using flash PIO overrides: CLOCK=5, MISO=6", Report())
    End Sub

    <Fact>
    Public Sub TestsReportTheirResultOrTheEnginesError()
        Start("101x")
        Assert.Contains("CW TRANSMIT successful", RunTest("CW TRANSMIT", "20", "0"))
        ' Channel 45 lies outside the 0-39 range, so the engine's error text comes back as a
        ' tab-indented line under the failure.
        Dim failed As String = RunTest("CW TRANSMIT", "45", "0")
        Assert.Contains("CW TRANSMIT failed", failed)
        Assert.Contains(vbTab & "Error: Channel 45 out of range (0-39)", failed)
        Assert.Contains("CRYSTAL TRIM SET successful", RunTest("CRYSTAL TRIM SET", "40"))
        Assert.Contains("RADIO STOP successful", RunTest("RADIO STOP"))
        Assert.Contains(vbTab & "Error: Power level 9 out of range (0-7)", RunTest("TX POWER LEVEL SET", "9"))
        ' Packet transmission continues after the test returns, so the report is pumped until the
        ' final message, and the countdown lines appear in the meantime.
        Assert.Contains("Channel frequency = 2412MHz", RunTest("PACKET TRANSMIT", "5", "37", "0", "2000"))
        PumpUntil(Function() Report().Contains("All packets sent"))
        Assert.Contains("All packets sent", Report())
        Assert.Matches("Packets left to send = [1-9]", Report())
        RunTest("RECEIVE", "20")
        PumpUntil(Function() Report().Contains("Average RSSI"))
        Assert.Contains("Average RSSI (approx.) = -50 dBm", Report())
        ' Stops the RECEIVE that is still running, before the PIO tests use the engine.
        Button("ButtonStop").PerformClick()
        RunTest("PIO SET", "F0", "F0", "A0")
        Assert.Contains("PIO Lines: 0x000000A0", RunTest("PIO GET"))
        RunTest("AIO SET", "2", "500")
        Assert.Contains("AIO Voltage: 500mV", RunTest("AIO GET", "2"))
        Assert.Contains("LED SET successful", RunTest("LED SET", "FF", "1", "250", "100"))
        Assert.Contains("UART LOOPBACK successful", RunTest("UART LOOPBACK", "1", "115200"))
        ' After UART LOOPBACK, the argument editor shows its choice box holding the last baud rate
        ' entered.
        Dim baud As ComboBox = CType(Member(Member(mControl, "ArgumentEdit1"), "mChoice"), ComboBox)
        Assert.True(baud.Visible)
        Assert.Equal("115200", baud.Text)
        Shutdown(mApp)

        Start("102x")
        Assert.Contains("Crystal Offset = 4ppm", RunTest("CRYSTAL OFFSET CALC", "2442", "2442.01"))
        ' On 102x the PIO values are wider than 32 bits, and PIO GET prints 16 hex digits instead
        ' of the 8 shown for 101x.
        RunTest("PIO SET", "F00000000", "F00000000", "A00000000")
        Assert.Contains("PIO Lines: 0x0000000A00000000", RunTest("PIO GET"))
        Assert.Contains("LED SET successful", RunTest("LED SET", "3", "1", "250"))
        ' Passing the same PIO (8) for TX and RX is rejected by the engine and reported as an
        ' error line.
        Assert.Contains(vbTab & "Error: TX and RX PIOs must differ", RunTest("UART LOOPBACK", "1", "38400", "8", "8"))
    End Sub

    <Fact>
    Public Sub ColdResetReconnectAboutHelpAndClose()
        Start("101x")
        Button("ButtonUser1").PerformClick()
        Assert.Contains("Chip cold reset: Success", Report())
        ' Without the firmware file the reset's reload fails. The Finally block puts the file back
        ' even if the click throws, so later tests still find it.
        File.Move(mFirmware, mFirmware & ".gone")
        Try
            Button("ButtonUser1").PerformClick()
        Finally
            File.Move(mFirmware & ".gone", mFirmware)
        End Try
        Assert.Contains("Chip cold reset: Failed", Report())
        ' A failed reset leaves Run disabled until the reconnect below succeeds.
        Assert.False(Button("ButtonRun").Enabled)

        ' The reconnect raises the connection dialogs again, which Accept answers. Waiting for the
        ' test list to refill marks the end of the reconnect.
        Run(Sub()
                Button("ButtonUser2").PerformClick()
                PumpUntil(Function() List.Items.Count > 0)
            End Sub, AddressOf Accept)
        Assert.Contains("Disconnected", Report())
        Assert.True(Button("ButtonRun").Enabled)

        Assert.Equal(2, AboutDialogsShown(mApp, 1000))
        Button("ButtonClose").PerformClick()
        Assert.False(mApp.Visible)
        ' Closing the dialog also disconnects the engine and clears its connection handle.
        Assert.False(mControl.TestEngine.Connected)
        Assert.Equal(IntPtr.Zero, mControl.TestEngine.ConnHandle)
    End Sub

    ''' <summary>Hands the bytes to the interface as the serial port would, and answers its comms error.</summary>
    Private Function Tester(ByVal testerIf As UetTesterInterface, ParamArray bytes As Byte()) As String
        ' Records the report length so only the output produced by this command is returned.
        Dim before As Integer = Report().Length
        ' The bytes are placed in the interface's command buffer exactly as received data would
        ' be, before ProcessCommand consumes them.
        CType(Member(testerIf, "mCommandBuffer"), List(Of Byte)).AddRange(bytes)
        ' Mono's SerialPort can't open a pseudo-terminal, so each answer to the tester fails to be
        ' written; the interface then asks whether to reconnect.
        Run(Sub() CallMember(testerIf, "ProcessCommand"), Function(form, text) DialogResult.No)
        ' The error flag left by the failed write is cleared through reflection, so the next
        ' command starts without a pending comms error.
        GetType(UetTesterInterface).GetField("mCommsError", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(testerIf, False)
        Return Report().Substring(before)
    End Function

    <Fact>
    Public Sub TheTesterInterfaceDrivesTheEngine()
        Start("101x")
        Dim engine As UetEngine = mControl.TestEngine
        Dim hci As New UetTesterInterfaceHci(mControl, engine)
        Dim reset As String = Tester(hci, 1, 3, &HC, 0)
        Assert.Contains("TESTER: Reset command received", reset)
        Assert.Contains("Cold Reset successful", reset)
        Assert.Contains("Error writing to tester", reset)
        Assert.Contains("RECEIVE successful", Tester(hci, 1, &H1D, &H20, 1, 5))
        Assert.Equal(UetTesterInterface.TestStatus.TESTING_RX, hci.Status)
        ' Gives the running receive time to count packets before the stop command reports the
        ' total.
        Pump(50)
        Assert.Matches("Packets received = [1-9]", Tester(hci, 1, &H1F, &H20, 0))
        Assert.Contains("TESTER: LETT command received (Channel 7, Length 37, Payload Type 2)", Tester(hci, 1, &H1E, &H20, 3, 7, 37, 2))
        Assert.Equal(UetTesterInterface.TestStatus.TESTING_TX, hci.Status)
        Assert.Contains("RADIO STOP successful", Tester(hci, 1, &H1F, &H20, 0))
        Assert.Equal(UetTesterInterface.TestStatus.IDLE, hci.Status)

        Dim twoWire As New UetTesterInterfaceTwoWire(mControl, engine)
        Assert.Contains("TESTER: LERT command received (Channel 5)", Tester(twoWire, &H45, 0))
        Assert.Equal(UetTesterInterface.TestStatus.TESTING_RX, twoWire.Status)
        ' 37 << 2 Or 2 = 148 Or 2 = 150. The assertion shows that this one byte yields length 37
        ' and payload type 2.
        Assert.Contains("TESTER: LETT command received (Channel 7, Length 37, Payload Type 2)", Tester(twoWire, &H87, 37 << 2 Or 2))
        Assert.Contains("RADIO STOP successful", Tester(twoWire, &HC0, 0))
        ' Two-wire commands here are two bytes long, so three bytes are refused with an error
        ' instead of being run.
        Assert.Contains("Too many bytes received from tester", Tester(twoWire, 1, 2, 3))
    End Sub
End Class
