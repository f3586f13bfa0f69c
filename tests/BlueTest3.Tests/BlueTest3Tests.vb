Imports System.IO

''' <summary>
''' Each test picks a chip through TESTENGINE_CHIP, starts the program with Start, and drives the
''' panel. The base class's Dispose shuts down whatever program is still open.
''' </summary>
Public Class BlueTest3Tests
    Inherits TestPanelTests(Of BlueTest3App, BlueTest3Control)

    ''' <summary>Starts the program on the chip given and connects as the user chooses.</summary>
    Private Sub Start(ByVal chip As String, Optional ByVal transport As TransportTypes = TransportTypes.TRANS_BCSP)
        ' Set before the program is created, so the chip named is in effect when it connects. Each
        ' later Start overwrites it.
        Environment.SetEnvironmentVariable("TESTENGINE_CHIP", chip)
        mApp = New BlueTest3App()
        mControl = CType(Member(mApp, "BlueTest3Control1"), BlueTest3Control)
        ' While the form is shown, the transport dialog is answered by choosing the given
        ' transport in its mTypes list and pressing OK.
        Run(Sub()
                mApp.Show()
                ' Waits up to ten seconds for the test list to be filled.
                PumpUntil(Function() List.Items.Count > 0)
            End Sub,
            Function(form, text)
                CType(Member(form, "mTypes"), ComboBox).SelectedItem = transport
                Return DialogResult.OK
            End Function)
    End Sub

    Private Function Names() As String()
        Return List.Items.Cast(Of TestBase)().Select(Function(t) t.Name).ToArray()
    End Function

    ''' <summary>
    ''' Gives the index-th argument edit, numbered from 0.
    ''' </summary>
    Private Function Edit(ByVal index As Integer) As ArgumentEdit
        Return CType(Member(mControl, "ArgumentEdit" & index), ArgumentEdit)
    End Function

    <Fact>
    Public Sub StartNeedsTheEngineThenCancellingTheTransportEndsIt()
        Dim reason As String = ""
        ' A new GUID-named folder is empty, so TestEngine.dll cannot be found from it.
        Environment.CurrentDirectory = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))).FullName
        Assert.False(BlueTest3Control.IsDllValid(reason))
        Assert.Equal("File 'TestEngine.dll' not found.", reason)
        ' Restores the folder the base class set, which holds the engine.
        Environment.CurrentDirectory = mFolder
        Assert.True(BlueTest3Control.IsDllValid(reason))

        ' Runs the real program and presses Escape on its Transport window. The test passes only
        ' if the program ends within 20 seconds.
        Assert.True(StartAndAct(mFolder, "BlueTest3.exe", "search --sync --onlyvisible --name ""^BlueTest3 - Transport$"" sleep 1 key --window %1 Escape"))
    End Sub

    <Fact>
    Public Sub TheTestsFollowTheChipFamilyAndTheTransport()
        Start("BC5")
        Assert.Contains("DEEP SLEEP", Names())
        Assert.Contains("Get Freq. Offset", Names())
        Assert.DoesNotContain("Set Freq. trim", Names())
        Assert.True(Button("ButtonUser1").Visible)
        Shutdown(mApp)

        ' HYDRA offers Set Freq. trim instead of DEEP SLEEP and hides both reset buttons.
        Start("HYDRA")
        Assert.Contains("Set Freq. trim", Names())
        Assert.DoesNotContain("DEEP SLEEP", Names())
        Assert.False(Button("ButtonUser1").Visible)
        Assert.False(Button("ButtonUser2").Visible)
        Shutdown(mApp)

        ' SPI on a BC7 gives no HQ support, so RADIO STATUS is listed but cannot be run.
        Start("BC7", TransportTypes.TRANS_SPI)
        SelectTest("RADIO STATUS")
        Assert.False(Button("ButtonRun").Enabled)
        Assert.Contains("Test disabled: Transport supporting HQ required", RunTest("RADIO STATUS"))
    End Sub

    <Fact>
    Public Sub ParametersAreEditedAndCheckedOnConversion()
        Start("BC5")
        SelectTest("RXSTART1")
        Assert.Equal(5, Enumerable.Range(0, 5).Count(Function(i) Edit(i).Visible))
        ' 70000 exceeds UShort's maximum of 65535, so converting the parameter overflows.
        Assert.Contains("Overflow during parameter conversion. Correct the parameter value(s).", RunTest("TXSTART", "70000"))
        Shutdown(mApp)

        Start("BC7")
        SelectTest("RXSTART1")
        ' A BC7 shows three argument edits for RXSTART1, where a BC5 shows five.
        Assert.Equal(3, Enumerable.Range(0, 5).Count(Function(i) Edit(i).Visible))
    End Sub

    <Fact>
    Public Sub RadioTestsRunOnceAndContinuously()
        Start("BC5")
        Assert.Contains("Radio Test TXSTART successful", RunTest("TXSTART", "2450", "65312"))
        Dim status As String = RunTest("RADIO STATUS")
        Assert.Contains("Internal transmission level: 32.", status)
        Assert.Contains("Radio Test RADIO STATUS successful", status)

        Assert.Contains("Radio Test CFG PKT successful", RunTest("CFG PKT", "4", "27"))
        Dim rx As String = RunTest("RXDATA1", "2441", "0", "0")
        ' After 1.3 seconds, at least two packet statistics lines are expected. After Stop, the
        ' report must not grow over the next 0.7 seconds.
        Pump(1300)
        Assert.True(Report().Split(ControlChars.Lf).Count(Function(l) l.StartsWith("RXPKTSTATS: NP: 800, NGP: 800")) >= 2)
        Button("ButtonStop").PerformClick()
        Dim stopped As Integer = Report().Length
        Pump(700)
        Assert.Equal(stopped, Report().Length)

        RunTest("BIT ERR1", "2441", "0", "2", "10000")
        Pump(700)
        Assert.Contains("Bits received                    10000", Report())
        ' Option2 switches to the second window, where the BER table appears.
        CType(Member(mControl, "Option2"), RadioButton).Checked = True
        Pump(700)
        Assert.StartsWith("%BER  #Bit    #ACErr", Report(1))
        Assert.Contains("0.07  20000", Report(1))
        Button("ButtonStop").PerformClick()

        Assert.Contains("Radio Test PCM LB successful", RunTest("PCM LB", "1"))
        ' PCM mode 9 is expected to fail where mode 1 succeeds.
        Assert.Contains("Radio Test PCM LB failed", RunTest("PCM LB", "9"))
    End Sub

    <Fact>
    Public Sub PcmToneTestsTakeANegativeDcOffsetAndTheHydraFormsTheirFixedOne()
        Start("BC5")
        Assert.Contains("Radio Test PCM TONE successful", RunTest("PCM TONE", "2", "6", "-100"))
        Assert.Contains("Radio Test PCM TONE STEREO successful", RunTest("PCM TONE STEREO", "2", "6", "-100", "1"))
        Shutdown(mApp)

        Start("BC7")
        ' A BC7 takes a fourth PCM TONE value, while a HYDRA takes three values and no DC offset.
        Assert.Contains("Radio Test PCM TONE successful", RunTest("PCM TONE", "2", "6", "-100", "1"))
        Shutdown(mApp)

        Start("HYDRA")
        Assert.Contains("Radio Test PCM TONE successful", RunTest("PCM TONE", "2", "6", "1"))
        Assert.Contains("Radio Test PCM TONE STEREO successful", RunTest("PCM TONE STEREO", "2", "6", "1"))
    End Sub

    <Fact>
    Public Sub DeviceTestsReportWhatTheChipAnswers()
        Start("BC5")
        Assert.Contains("ENABLE DUT MODE successful (Device made connectable)", RunTest("ENABLE DUT MODE"))
        ' A second ENABLE DUT MODE reports that the device was not made connectable.
        Assert.Contains("ENABLE DUT MODE successful (Device not made connectable)", RunTest("ENABLE DUT MODE"))
        Assert.Contains("BLE TEST TX successful", RunTest("BLE TEST TX", "5", "37", "0"))
        Assert.Contains("BLE TEST RX successful", RunTest("BLE TEST RX", "5", "0"))
        ' Gives the receiver 0.1 seconds to count packets before the test is ended.
        Pump(100)
        Dim ending As String = RunTest("BLE TEST END")
        Assert.Matches("Received packet count: [1-9]", ending)
        Assert.Contains("BLE TEST END successful", ending)

        RunTest("Set PIO", "00F0", "00A0")
        Dim read As String = RunTest("Read PIO")
        Assert.Contains("PIO Mask: 0x00F0", read)
        ' The values are shown in hex and as sixteen binary digits.
        Assert.Contains("PIO Values: 0x00A0  0000000010100000", read)
        Assert.Contains("Provoke Fault 0x0 successful", RunTest("Provoke Fault", "0"))
        Assert.Contains("Chip version: BC5 0x2A00", RunTest("Read chip version"))
    End Sub

    <Fact>
    Public Sub CrystalAndFrequencyTrimTestsFollowTheChip()
        Start("BC5")
        Dim offset As String = RunTest("Set Xtal Offset", "2441", "2441.01")
        ' An actual frequency of 2441.01 against a nominal 2441 gives an offset of 66.
        Assert.Contains("Calculated offset: 66", offset)
        Assert.Contains("The operation was successful", offset)
        Assert.Contains("Approx. frequency offset (kHz): -10.069", RunTest("Get Freq. Offset", "2441"))
        ' The offset is now nonzero, so a second attempt is aborted.
        Dim aborted As String = RunTest("Set Xtal Offset", "2441", "2441.01")
        Assert.StartsWith("The current offset is non-zero.", aborted)
        Assert.Contains("Operation aborted", aborted)
        Shutdown(mApp)

        Start("HYDRA")
        ' The value is read as hex, so "40" is trim 0x40, which is 64.
        Assert.Contains("XtalFreqTrim MIB value for trim value 0x40 (64) = 0x20 (32)", RunTest("Set Freq. trim", "40"))
    End Sub

    <Fact>
    Public Sub ResetsReportSuccessFailureOrAnInvalidHandle()
        Start("BC5")
        Button("ButtonUser1").PerformClick()
        Assert.Contains("Chip cold reset : success", Report())
        ' After fault 1, a warm reset fails. A cold reset followed by a warm reset then succeeds.
        RunTest("Provoke Fault", "1")
        Button("ButtonUser2").PerformClick()
        Assert.Contains("Chip warm reset : failed", Report())
        Button("ButtonUser1").PerformClick()
        Button("ButtonUser2").PerformClick()
        Assert.Contains("Chip warm reset : success", Report())

        ' Zeroes the handle, so the next reset finds it invalid and reconnects first.
        CType(Member(mControl, "DeviceControl"), Truetest).Disconnect()
        Dim before As Integer = Report().Length
        Button("ButtonUser1").PerformClick()
        Dim reconnect As String = Report().Substring(before)
        Assert.Contains("Invalid truetest handle. Attempting reconnection", reconnect)
        Assert.Contains("Connected to BC5 on TRANS_BCSP", reconnect)
        Assert.NotEqual(0UI, CType(Member(mControl, "DeviceControl"), Truetest).truetest_handle)
    End Sub

    <Fact>
    Public Sub AboutHelpAndClose()
        Start("BC5")
        ' One About dialog comes from the context menu and one from a system menu command with ID
        ' 1000, which makes two.
        Assert.Equal(2, AboutDialogsShown(mApp, 1000))

        Dim engine As Truetest = CType(Member(mControl, "DeviceControl"), Truetest)
        Button("ButtonClose").PerformClick()
        Assert.False(mApp.Visible)
        ' Closing the panel disconnects the engine, which leaves the handle at 0.
        Assert.Equal(0UI, engine.truetest_handle)
    End Sub
End Class
