Imports TELDEDOR.HostTools.Common.TestControl
Imports System.Runtime.InteropServices

''' <summary>
''' uEnergy connection specific extended test class: 
''' </summary>
''' <remarks></remarks>
Public MustInherit Class Test
    Inherits TestBase

    Public Const PKT_TX_TEST_NAME As String = "PACKET TRANSMIT"
    Public Const RX_TEST_NAME As String = "RECEIVE"
    Public Const RAD_STOP_TEST_NAME As String = "RADIO STOP"

    ''' <summary>
    ''' The driver's last-error text is fetched only when PerformTest returns non-zero. The report
    ''' string is built whether or not the test failed.
    ''' </summary>
    Public Overrides Function RunTest(ByRef reportString As String, ByRef errorString As String) As Integer
        Dim error_no As Integer = Me.PerformTest()
        If (error_no <> 0) Then
            errorString = Marshal.PtrToStringAnsi(uEnergyTest.uetGetLastError(TestEngine.ConnHandle))
        End If
        reportString = GetReport()

        Return error_no
    End Function
    Protected Overrides Function GetReport() As String
        ' The doubled braces produce a literal "{0}", so a test named "RADIO STOP" yields "RADIO
        ' STOP {0}", leaving a placeholder to be filled in by a later Format call.
        Return String.Format("{0} {{0}}", Me.Name)
    End Function

    ''' <summary>
    ''' Provides access to the specific uEnergy test implementation that provides access to all
    ''' the driver functions.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared ReadOnly Property TestEngine() As UetEngine
        Get
            ' Shared, so every test uses the one engine and the one connection handle. The cast
            ' requires mDeviceControl to be a UetEngine.
            Return CType(mDeviceControl, UetEngine)
        End Get
    End Property

    ''' <summary>
    ''' Overrides the base behaviour for the uEnergy test implementation.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function PerformTest() As Integer
        ' Any non-zero value counts as a failure in RunTest. A derived test that does not override
        ' this therefore fails and reads the driver's last error.
        Return -1
    End Function

    Public Overrides Function PerformContinuousTest() As Integer
        Return -1
    End Function

    ''' <summary>
    ''' Allows specific implementations to indicate if the test executable.
    ''' </summary>
    ''' <returns>Returns true if the library is valid otherwise, false.</returns>
    ''' <remarks></remarks>
    Public Overrides Function GetExecuteValidity() As Boolean
        Return True
    End Function

    'Define some constants used withn the RF tests
    Protected Const DEFAULT_RF_CHANNEL As Byte = 20 'This will be 2442MHz
    ''' <summary>
    ''' 0 means no override. CarrierWaveTest relies on this value to decide whether to report the
    ''' channel frequency.
    ''' </summary>
    Protected Const DEFAULT_FREQUENCY_MHZ As UShort = 0 'allow channel selection to automatically select the correct frequency

    'Fixed frequency of 0 channel (i.e. first channel of the band)
    Protected Const CHANNEL_0_FREQ_MHZ As UShort = 2402

    'These strings are used for hex formatting data values.
    Protected Const HexFormat16 As String = "0x{0:X4}"
    Protected Const HexFormat32 As String = "0x{0:X8}"
    Protected Const HexFormat64 As String = "0x{0:X16}"

    ''' <summary>
    ''' Returns the frequency in Mhz of the given channel number. The DRANEBEX10xx RF frequency
    ''' for channel 0 is 2402Mhz and every channel thereafter is 2Mhz above the previous one.
    ''' </summary>
    ''' <param name="channel">The channel number (0 - 39 in the base band)</param>
    ''' <returns>The frequency in MHz for the given channel</returns>
    ''' <remarks></remarks>
    Protected Function GetChannelFrequencyMhz(ByVal channel As Byte) As UShort
        ' Channels are 2 MHz apart from 2402 MHz. Channel 20 gives 2402 + 40 = 2442, and channel
        ' 39 gives 2480. The product is computed as Integer, so even channel 255 (2912) does not
        ' overflow.
        Return CHANNEL_0_FREQ_MHZ + CType(channel * 2, UShort)
    End Function

    ''' <summary>
    ''' Outputs a line indicating the frequency based on the channel number given. 
    ''' </summary>
    ''' <param name="channel">The channel number (0 - 39 in the base band)</param>
    ''' <remarks></remarks>
    Protected Sub ReportChannelFrequency(ByVal channel As Byte)
        mReporter.Report(IReporter.ReportWindows.Tests, String.Format("Channel frequency = {0}MHz", GetChannelFrequencyMhz(channel)))
    End Sub

#Region "Initialisation"
    Public Sub New(ByVal name As String)
        MyBase.New(0, name)
    End Sub
#End Region
End Class


''' <summary>
''' Base class for any test that is to be repeated automatically to continually capture 
''' results.
''' </summary>
Public MustInherit Class ContinuousTest
    Inherits Test

    ''' <summary>
    ''' If the test uses a continuous mode then this should return true to indicate that the 
    ''' test mode is using the continuous sampling method.
    ''' </summary>
    ''' <returns>Returns true if the test is using the continuous sampling method and a repetition rate of
    ''' 1 second will be used.</returns>
    ''' <remarks></remarks>
    Public MustOverride Function IsContinuousEnabled() As Boolean

    Public Sub New(ByVal name As String)
        MyBase.New(name)
    End Sub

    ''' <summary>
    ''' Allows the test object to specify the rep rate of the ContinuousTest
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>The default setting is 1 second</remarks>
    Public Overrides Function GetContinuousTestPeriod() As Integer
        ' The period is in milliseconds, so 1000 polls once per second.
        Return 1000
    End Function
End Class


#Region "Carrier Wave Transmit test"

Public Class CarrierWaveTest
    Inherits Test

    Public Sub New()
        MyBase.New("CW TRANSMIT")
        ' The frequency override parameter is added only without UCI, so the parameter list is one
        ' entry shorter under UCI.
        Parameters.Add(New TestParameter("Channel (0-39)", DEFAULT_RF_CHANNEL, TestParameter.eDataType.dt_uint16))

        If (TestEngine.UseUci = False) Then
            Parameters.Add(New TestParameter("Freq. Override (MHz)", DEFAULT_FREQUENCY_MHZ, TestParameter.eDataType.dt_uint16))
        End If
    End Sub

    Public Overrides Function PerformTest() As Integer
        Dim channel As Byte = CType(Parameters(0).Value, Byte)
        Dim freq As UShort = 0

        ' Parameters(1) exists only when the constructor saw UseUci = False. This read must stay
        ' behind the same check, or the index is out of range.
        If (TestEngine.UseUci = False) Then
            freq = CType(Parameters(1).Value, UShort)
        End If

        ' With freq left at 0, the driver selects the frequency from the channel. Under UCI freq
        ' is always 0.
        Dim error_no As Integer = uEnergyTest.uetRadCwStart(TestEngine.ConnHandle, channel, freq)

        'Only report the channel frequency if the frequency hasn't been given explicitly
        If (error_no = uEnergyTest.UETERR_NO_ERROR AndAlso freq = DEFAULT_FREQUENCY_MHZ) Then
            ReportChannelFrequency(channel)
        End If

        Return error_no
    End Function
End Class

#End Region

#Region "Radio Stop test"

Public Class RadioStopTest
    Inherits Test

    Public Sub New()
        MyBase.New(RAD_STOP_TEST_NAME)
    End Sub

    Public Overrides Function PerformTest() As Integer
        Return uEnergyTest.uetRadStop(TestEngine.ConnHandle)
    End Function
End Class

#End Region

#Region "Crystal Trim test"

Public Class XtalTrimTest
    Inherits Test

    Public Sub New()
        MyBase.New("CRYSTAL TRIM SET")
        ' 32 is the midpoint of the 0-63 trim range.
        Parameters.Add(New TestParameter("Trim Value (0-63)", 32, TestParameter.eDataType.dt_uint16))
    End Sub

    Public Overrides Function PerformTest() As Integer
        Dim xtalTrimValue As UShort = CType(Parameters(0).Value, UShort)
        Return uEnergyTest.uetRadSetXtalTrim(TestEngine.ConnHandle, xtalTrimValue)
    End Function
End Class

#End Region

#Region "Crystal Offset test"

Public Class XtalOffsetCalc
    Inherits Test

    Public Sub New()
        MyBase.New("CRYSTAL OFFSET CALC")
        ' Both frequencies default to channel 20 (2442 MHz), so running with unchanged values
        ' compares equal frequencies.
        Parameters.Add(New TestParameter("Nominal Freq. (MHz)", CDbl(GetChannelFrequencyMhz(DEFAULT_RF_CHANNEL)), TestParameter.eDataType.dt_double))
        Parameters.Add(New TestParameter("Actual Freq. (MHz)", CDbl(GetChannelFrequencyMhz(DEFAULT_RF_CHANNEL)), TestParameter.eDataType.dt_double))
    End Sub

    Public Overrides Function PerformTest() As Integer
        Dim xtalOffset As Short
        Dim error_no As Integer = uEnergyTest.uetRadCalcXtalOffset(TestEngine.ConnHandle, Parameters(0).ValueDouble, Parameters(1).ValueDouble, xtalOffset)

        ' xtalOffset is only reported once the driver call succeeds.
        If (error_no = uEnergyTest.UETERR_NO_ERROR) Then
            mReporter.Report(IReporter.ReportWindows.Tests, String.Format("Crystal Offset = {0}ppm", xtalOffset))
        End If

        Return error_no
    End Function
End Class

#End Region

#Region "Transmit Packet test"

Public Class TransmitPktTest
    Inherits ContinuousTest

    Public Sub New()
        MyBase.New(PKT_TX_TEST_NAME)
        Parameters.Add(New TestParameter("Channel (0-39)", DEFAULT_RF_CHANNEL, TestParameter.eDataType.dt_uint16))
        Parameters.Add(New TestParameter("Pkt. Length (0-37)", 37, TestParameter.eDataType.dt_uint16))
        Parameters.Add(New TestParameter("Payload Type (0-7)", 0, TestParameter.eDataType.dt_uint16))
        Parameters.Add(New TestParameter("Num. Pkts. (0-65535)", 0, TestParameter.eDataType.dt_uint16))
        ' Polling stays off until PerformTest sees a non-zero packet count.
        mIsContinuousEnabled = False
    End Sub

    Public Overrides Function PerformTest() As Integer
        ' A packet count of 0 leaves polling off. Any other count turns it on. The flag is set
        ' before the start call, so it is set even if the start fails.
        mIsContinuousEnabled = (Parameters(3).Value <> 0)

        Dim channel As Byte = CType(Parameters(0).Value, Byte)
        Dim error_no As Integer = uEnergyTest.uetRadTxStart(TestEngine.ConnHandle, _
                                                            channel, _
                                                            CType(Parameters(1).Value, Byte), _
                                                            CType(Parameters(2).Value, Byte), _
                                                            CType(Parameters(3).Value, UShort))

        If (error_no = uEnergyTest.UETERR_NO_ERROR) Then
            ReportChannelFrequency(channel)
        End If

        Return error_no
    End Function

    Public Overrides Function IsContinuousEnabled() As Boolean
        Return mIsContinuousEnabled
    End Function

    Public Overrides Function PerformContinuousTest() As Integer
        Dim pktsSent As UShort
        Dim error_no As Integer = uEnergyTest.uetRadTxGetPkts(TestEngine.ConnHandle, pktsSent)

        If (error_no = uEnergyTest.UETERR_NO_ERROR) Then
            ' The value from uetRadTxGetPkts is reported as packets still to send, not packets
            ' already sent.
            mReporter.Report(IReporter.ReportWindows.Tests, String.Format("Packets left to send = {0}", pktsSent))

            ' Clearing the flag here ends the polling once the driver reports nothing left to
            ' send.
            If (pktsSent = 0) Then
                mReporter.Report(IReporter.ReportWindows.Tests, "All packets sent")
                mIsContinuousEnabled = False
            End If
        End If

        Return error_no
    End Function

    Dim mIsContinuousEnabled As Boolean
End Class

#End Region

#Region "Set Tx Power Level test"

Public Class SetTxPowerLevelTest
    Inherits Test

    Public Sub New()
        MyBase.New("TX POWER LEVEL SET")
        Dim levelMax As UShort = 15
        Dim powerLevel As UShort = 8

        ' Without UCI the power range shrinks from 0-15 to 0-7 and the default drops from 8 to 4.
        ' The label is built from levelMax so it shows the active range.
        If (TestEngine.UseUci = False) Then
            levelMax = 7

            'The default when not using UCI
            powerLevel = 4
        End If
        Parameters.Add(New TestParameter(String.Format("Power Level (0-{0})", levelMax), powerLevel, TestParameter.eDataType.dt_uint32))
    End Sub

    Public Overrides Function PerformTest() As Integer
        ' The level is passed as a Byte even though the parameter is stored as a 32-bit value.
        Return uEnergyTest.uetRadTxSetPowerLevel(TestEngine.ConnHandle, CType(Parameters(0).Value, Byte))
    End Function
End Class

#End Region

#Region "Receive test"

Public Class ReceiveTest
    Inherits ContinuousTest

    Public Sub New()
        MyBase.New(RX_TEST_NAME)
        Parameters.Add(New TestParameter("Channel (0-39)", DEFAULT_RF_CHANNEL, TestParameter.eDataType.dt_uint16))
    End Sub

    Public Overrides Function PerformTest() As Integer
        Dim channel As Byte = CType(Parameters(0).Value, Byte)
        Dim error_no As Integer = uEnergyTest.uetRadRxStart(TestEngine.ConnHandle, channel)

        If (error_no = uEnergyTest.UETERR_NO_ERROR) Then
            ReportChannelFrequency(channel)
        End If

        Return error_no
    End Function

    Public Overrides Function PerformContinuousTest() As Integer
        Dim pktsReceived As UShort
        Dim rssi As Short
        Dim crcErrors As Integer
        Dim error_no As Integer

        'Use the "improved" version if the firmware supports it or UCI is enabled.
        If (TestEngine.FirmwareApiVersion >= RX_RESULTS_SUPPORTED_FROM_API_VER Or TestEngine.UseUci) Then
            error_no = uEnergyTest.uetRadRxGetResults(TestEngine.ConnHandle, pktsReceived, rssi, crcErrors)

        Else
            error_no = uEnergyTest.uetRadRxGetPkts(TestEngine.ConnHandle, pktsReceived)
        End If

        If (error_no = uEnergyTest.UETERR_NO_ERROR) Then
            mReporter.Report(IReporter.ReportWindows.Tests, String.Format("Packets received = {0}", pktsReceived))

            'See if RSSI is also supported before attempting to display it
            If (TestEngine.UseUci _
                OrElse TestEngine.FirmwareApiVersion >= RX_RESULTS_SUPPORTED_FROM_API_VER) Then

                ' An average RSSI needs at least one packet, so nothing is shown while the count
                ' is 0.
                If (pktsReceived > 0) Then
                    mReporter.Report(IReporter.ReportWindows.Tests, String.Format("Average RSSI (approx.) = {0} dBm", rssi))
                End If
            End If
        End If

        Return error_no
    End Function

    Private Const RX_RESULTS_SUPPORTED_FROM_API_VER As UInt32 = &H10001

    Public Overrides Function IsContinuousEnabled() As Boolean
        ' Receive always polls, once every GetContinuousTestPeriod (1000 ms), until the test is
        ' stopped.
        Return True
    End Function
End Class

#End Region

#Region "PIO tests"

Public Class SetPioTest
    Inherits Test

    Public Sub New()
        MyBase.New("PIO SET")
        Parameters.Add(New TestParameter("Mask", &HFFFFF000, TestParameter.eDataType.dt_hex))
        Parameters.Add(New TestParameter("Direction", &HFFFFF000, TestParameter.eDataType.dt_hex))
        Parameters.Add(New TestParameter("State", &HFFFFFFFF, TestParameter.eDataType.dt_hex))
    End Sub

    Public Overrides Function PerformTest() As Integer
        'Assign the requested PIOs as outputs before setting their state (obviously different to the default implementation
        'inherited from TELDEDOR test base).
        Dim error_no As Integer = uEnergyTest.uetPioAssign(TestEngine.ConnHandle, CType(Parameters(0).Value, UInt32), CType(Parameters(1).Value, UInt32))

        ' If the assign step fails, no state is written and the assign error code is returned.
        If (error_no <> uEnergyTest.UETERR_NO_ERROR) Then
            mReporter.Report(IReporter.ReportWindows.Tests, "ERROR: Failed to assign requested PIOs as outputs")
        Else
            'Replicate the mask applied to the direction to produce the assigned pio bits (required to prevent some bits
            ' being set that were not assigned as outputs)
            Dim outputPioLines As UInt32 = CType(Parameters(0).Value, UInt32) And CType(Parameters(1).Value, UInt32)

            error_no = uEnergyTest.uetPioSet(TestEngine.ConnHandle, outputPioLines, CType(Parameters(2).Value, UInt32))
        End If

        Return error_no
    End Function
End Class

Public Class SetPio64Test
    Inherits Test

    Public Sub New()
        MyBase.New("PIO SET")
        Parameters.Add(New TestParameter("Mask", &HF00000UL, TestParameter.eDataType.dt_hex64))
        Parameters.Add(New TestParameter("Direction", &HF00000UL, TestParameter.eDataType.dt_hex64))
        Parameters.Add(New TestParameter("State", &HFFFFFFFFFFFFUL, TestParameter.eDataType.dt_hex64))
    End Sub

    Public Overrides Function PerformTest() As Integer
        'Assign the requested PIOs as outputs before setting their state (obviously different to the default implementation
        'inherited from TELDEDOR test base).
        Dim error_no As Integer = uEnergyTest.uetPioAssign64(TestEngine.ConnHandle, Parameters(0).Value64, Parameters(1).Value64)

        If (error_no <> uEnergyTest.UETERR_NO_ERROR) Then
            mReporter.Report(IReporter.ReportWindows.Tests, "ERROR: Failed to assign requested PIOs as outputs")
        Else
            'Replicate the mask applied to the direction to produce the assigned pio bits (required to prevent some bits
            ' being set that were not assigned as outputs)
            Dim outputPioLines As UInt64 = Parameters(0).Value64 And Parameters(1).Value64

            error_no = uEnergyTest.uetPioSet64(TestEngine.ConnHandle, outputPioLines, Parameters(2).Value64)
        End If

        Return error_no
    End Function
End Class

Public Class GetPioTest
    Inherits Test

    Public Sub New()
        MyBase.New("PIO GET")
    End Sub

    Public Overrides Function PerformTest() As Integer
        Dim direction As UInt32 = 0
        Dim error_no As Integer
        Dim data As UInt32 = 0

        error_no = uEnergyTest.uetPioGet(TestEngine.ConnHandle, direction, data)

        If (error_no = uEnergyTest.UETERR_NO_ERROR) Then
            mReporter.ReportBits(IReporter.ReportWindows.Tests, "PIO Direction: 0x{0:X8}", direction)
            mReporter.ReportBits(IReporter.ReportWindows.Tests, "PIO Lines: 0x{0:X8}", data)
        End If

        Return error_no
    End Function
End Class

Public Class GetPio64Test
    Inherits Test

    Public Sub New()
        MyBase.New("PIO GET")
    End Sub

    Public Overrides Function PerformTest() As Integer
        Dim direction As UInt64 = 0
        Dim error_no As Integer
        Dim data As UInt64 = 0

        error_no = uEnergyTest.uetPioGet64(TestEngine.ConnHandle, direction, data)

        If (error_no = uEnergyTest.UETERR_NO_ERROR) Then
            mReporter.ReportBits(IReporter.ReportWindows.Tests, "PIO Direction: 0x{0:X16}", direction)
            mReporter.ReportBits(IReporter.ReportWindows.Tests, "PIO Lines: 0x{0:X16}", data)
        End If

        Return error_no
    End Function
End Class
#End Region

#Region "AIO test"

Public Class SetAioTest
    Inherits Test

    Public Sub New()
        MyBase.New("AIO SET")
        Parameters.Add(New TestParameter("AIO Line", 0, TestParameter.eDataType.dt_uint16))
        Parameters.Add(New TestParameter("Voltage (mV)", 0, TestParameter.eDataType.dt_uint16))
    End Sub

    Protected Overrides Function GetReport() As String
        Return String.Format("{0} {{0}}", Me.Name)
    End Function

    Public Overrides Function PerformTest() As Integer
        Return uEnergyTest.uetAioSet(TestEngine.ConnHandle, CType(Parameters(0).Value, Byte), CType(Parameters(1).Value, UShort))
    End Function
End Class

Public Class GetAioTest
    Inherits Test

    Public Sub New()
        MyBase.New("AIO GET")
        Parameters.Add(New TestParameter("AIO Line", 0, TestParameter.eDataType.dt_uint16))
    End Sub

    Protected Overrides Function GetReport() As String
        Return String.Format("{0} {{0}}", Me.Name)
    End Function

    Public Overrides Function PerformTest() As Integer
        Dim voltage As UShort = 0

        Dim error_no As Integer = uEnergyTest.uetAioGet(TestEngine.ConnHandle, _
                                                        CType(Parameters(0).Value, Byte), voltage)

        ' The voltage is only shown when the driver returns 0.
        If (error_no = uEnergyTest.UETERR_NO_ERROR) Then
            mReporter.Report(IReporter.ReportWindows.Tests, String.Format("AIO Voltage: {0}mV", voltage))
        End If

        Return error_no
    End Function
End Class

#End Region

#Region "LED test"

Public Class SetLedTestMultiple
    Inherits Test

    Public Sub New()
        MyBase.New("LED SET")
        Parameters.Add(New TestParameter("Mask", &HFFFFFFFF, TestParameter.eDataType.dt_hex)) '0xFFFFFFFF = all leds
        Parameters.Add(New TestParameter("Mode", 1, TestParameter.eDataType.dt_uint16))
        Parameters.Add(New TestParameter("Interval (ms)", 250, TestParameter.eDataType.dt_uint16))
        Parameters.Add(New TestParameter("Brightness (%)", 100, TestParameter.eDataType.dt_uint16))
    End Sub

    Public Overrides Function PerformTest() As Integer
        Return uEnergyTest.uetLedSet(TestEngine.ConnHandle, _
                                     CType(Parameters(0).Value, UInt32), _
                                     CType(Parameters(1).Value, Byte), _
                                     CType(Parameters(2).Value, UInt16), _
                                     CType(Parameters(3).Value, Byte))
    End Function

End Class

Public Class SetLedTestSingle
    Inherits Test

    Public Sub New()
        MyBase.New("LED SET")
        Parameters.Add(New TestParameter("PIO Number", 0, TestParameter.eDataType.dt_uint16)) '0 = all leds
        Parameters.Add(New TestParameter("Mode", 1, TestParameter.eDataType.dt_uint16))
        Parameters.Add(New TestParameter("Interval (ms)", 250, TestParameter.eDataType.dt_uint16))
    End Sub

    Public Overrides Function PerformTest() As Integer
        ' Unlike the multiple-LED test, no brightness parameter is offered here and 0 is always
        ' passed.
        Return uEnergyTest.uetLedSetSingle(TestEngine.ConnHandle, CType(Parameters(0).Value, Byte), CType(Parameters(1).Value, Byte), CType(Parameters(2).Value, UInt16), 0)
    End Function
End Class

#End Region

#Region "UART LOOOPBACK tests"

Public Class UartLbTestBase
    Inherits Test

    Public Sub New()
        MyBase.New("UART LOOPBACK")
        Parameters.Add(New TestParameter("Port Number", 1, TestParameter.eDataType.dt_uint16))
        ' Only these listed rates are offered, and the default 38400 is one of them.
        Dim baud As Long() = {2400, 9600, 19200, 38400, 57600, 115200, 230400, 460800, 921600, 1382400, 1843200, 2764800, 3686400, 5529600}
        Parameters.Add(New TestParameter("Baud Rate", 38400, TestParameter.eDataType.dt_uint32, baud))
    End Sub
End Class

Public Class UartLbTest
    Inherits UartLbTestBase

    ''' <summary>
    ''' No explicit base call is written, so the parameterless UartLbTestBase constructor runs
    ''' implicitly and still adds the port and baud parameters.
    ''' </summary>
    Public Sub New()
        'Nothing to add here over and above the base class
    End Sub

    Public Overrides Function PerformTest() As Integer
        ' The port number becomes a port name, so 1 becomes "COM1".
        Return uEnergyTest.uetUartLbTest(TestEngine.ConnHandle, _
                                         String.Format("COM{0}", Parameters(0).Value), _
                                         CType(Parameters(1).Value, UInt32))
    End Function
End Class

Public Class UartLbConfigurableTest
    Inherits UartLbTestBase

    Public Sub New()
        MyBase.New()
        Parameters.Add(New TestParameter("TX PIO", 8, TestParameter.eDataType.dt_uint16))
        Parameters.Add(New TestParameter("RX PIO", 9, TestParameter.eDataType.dt_uint16))
    End Sub

    ''' <summary>
    ''' Parameters 0 and 1 come from the base class and 2 and 3 are added here, so the base must
    ''' keep adding exactly two parameters first.
    ''' </summary>
    Public Overrides Function PerformTest() As Integer
        Return uEnergyTest.uetUartLbConfigurableTest(TestEngine.ConnHandle, _
                                                     String.Format("COM{0}", Parameters(0).Value), _
                                                     CType(Parameters(1).Value, System.UInt32), _
                                                     CType(Parameters(2).Value, System.Byte), _
                                                     CType(Parameters(3).Value, System.Byte), 0, 0, 0)
    End Function
End Class

#End Region
