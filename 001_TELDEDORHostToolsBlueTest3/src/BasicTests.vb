' Defines host-side device tests that send commands through TestEngine using
' TestEngine.truetest_handle, print results through TestBase.mReporter, and return a code that is
' compared with TestEngine.BTRC_SUCCESS. Each concrete test sets its id, display name and default
' TestParameter list in its constructor, and reads those parameters by index in PerformTest. The
' PIO tests have two branches: PIOTest16 reads and writes 16-bit masks directly, while PIOTest32
' maps the lines before every access; the set tests write and then read back. Several constructors
' probe the device once and return the stored result from GetExecuteValidity. The BLE tests share
' one static record of the last started command, so starting any BLE test first ends whatever test
' is running.
Imports TELDEDOR.HostTools.Common.TestControl

''' <summary>
''' Abstract class to handle common PIO tests
''' </summary>
Public MustInherit Class PIOTest
    Inherits Test

    ''' <summary>
    ''' Write fills pioMask and value from the parameters before each hardware call; PIOTest32.Read
    ''' also overwrites value with the read-back levels.
    ''' </summary>
    Protected pioMask As UInt32
    Protected value As UInt32

    ''' <summary>
    ''' Read and Write clear this at the start of every run, and the concrete PerformTest methods
    ''' store failure text in it; GetReport returns it unchanged.
    ''' </summary>
    Private reportStr As String = ""


    Public MustOverride Function Read() As Integer
    Public MustOverride Function Write() As Integer


    Protected Sub New(ByVal id As Integer, ByVal name As String)
        MyBase.New(id, name)
    End Sub

    ''' <summary>
    ''' Sealed, so every PIO test reports through setReport and cannot supply its own report text.
    ''' </summary>
    Protected NotOverridable Overrides Function GetReport() As String
        Return reportStr
    End Function

    Public Sub setReport(ByVal report As String)
        reportStr = report
    End Sub

    ''' <summary>
    ''' Probes for the 32-bit PIO command by issuing it once. Only return code 2 means unsupported;
    ''' every other code, including other failures, counts as supported.
    ''' </summary>
    Public Shared Function SupportExtended() As Boolean
        Dim pio32Mask As UInt32
        Dim pio32Direction As UInt32
        Dim retVal As Integer

        ' The mask and direction outputs are discarded; only the return code is used.
        retVal = TestEngine.bccmdGetPio32(TestEngine.truetest_handle, pio32Mask, pio32Direction)

        ' 2 = command not supported
        Return retVal <> 2
    End Function

End Class

''' <summary>
''' 16-bit PIO access with no line-mapping step. Read only reports the device state and leaves the
''' inherited fields unchanged.
''' </summary>
Public MustInherit Class PIOTest16
    Inherits PIOTest

    ''' <summary>
    ''' For example, mask 0xA5 is formatted as 0x00A5.
    ''' </summary>
    Protected Const HexFormat16 As String = "0x{0:X4}"

    Protected Sub New(ByVal id As Integer, ByVal name As String)
        MyBase.New(id, name)
    End Sub

    ''' <summary>
    ''' Reads the mask and value words into locals and reports them as bit fields. Nothing is
    ''' printed when the call fails, and the code is passed back to PerformTest.
    ''' </summary>
    Public Overrides Function Read() As Integer
        Dim retVal As Integer
        Dim mask As UInt16
        Dim values As UInt16

        ' Clears any earlier failure text so that a successful run reports empty text.
        setReport("")

        ' Firstly read the values and directions 
        retVal = TestEngine.bccmdGetPio(TestEngine.truetest_handle, mask, values)

        If retVal = TestEngine.BTRC_SUCCESS Then
            TestBase.mReporter.ReportBits(IReporter.ReportWindows.Results, "PIO Mask: " & HexFormat16, mask)
            TestBase.mReporter.ReportBits(IReporter.ReportWindows.Results, "PIO Values: " & HexFormat16, values)
        End If

        Return retVal

    End Function

    ''' <summary>
    ''' Takes Parameters(0) as the mask and Parameters(1) as the values, matching the order used in
    ''' setPIOTest16. The 16-bit parameter values are widened into the UInt32 fields.
    ''' </summary>
    Public Overrides Function Write() As Integer

        Dim retVal As Integer

        setReport("")

        ' Firstly read the values and directions 
        pioMask = Parameters(0).Value
        value = Parameters(1).Value

        retVal = TestEngine.bccmdSetPio(TestEngine.truetest_handle, pioMask, value)

        Return retVal

    End Function


End Class

''' <summary>
''' 32-bit PIO access. Read and Write both call bccmdMapPio32 with the Map Mask first and stop if
''' that call fails, so the map mask must always be Parameters(0) in concrete subclasses.
''' </summary>
Public MustInherit Class PIOTest32
    Inherits PIOTest

    ''' <summary>
    ''' Passed as the second argument of every bccmdMapPio32 call, with all 32 bits set.
    ''' </summary>
    Private Const ALL_LINES_AS_PIO As UInt32 = &HFFFFFFFFUI

    ''' <summary>
    ''' For example, 0x30000 is formatted as 0x00030000.
    ''' </summary>
    Protected Const HexFormat32 As String = "0x{0:X8}"

    Protected mapMask As UInt32
    Protected direction As UInt32

    ''' <summary>
    ''' Output of the map and set calls. The concrete tests print it in hex when a run fails, so it
    ''' holds whatever the last of those calls left.
    ''' </summary>
    Protected errLines As UInt32

    Protected Sub New(ByVal id As Integer, ByVal name As String)
        MyBase.New(id, name)
    End Sub


    ''' <summary>
    ''' Map, then read. The read fills the shared direction and value fields, which are reported
    ''' only when both calls succeed. The first failing code is returned.
    ''' </summary>
    Public Overrides Function Read() As Integer
        Dim retVal As Integer

        setReport("")

        ' Both concrete 32-bit tests declare Map Mask as their first parameter.
        mapMask = Parameters(0).Value

        ' First map the PIO lines as PIO
        retVal = TestEngine.bccmdMapPio32(TestEngine.truetest_handle, mapMask, ALL_LINES_AS_PIO, errLines)

        ' Reading is skipped if mapping failed; the map failure code is then returned as it is.
        If retVal = TestEngine.BTRC_SUCCESS Then
            ' Now read the values and directions 
            retVal = TestEngine.bccmdGetPio32(TestEngine.truetest_handle, direction, value)

            If retVal = TestEngine.BTRC_SUCCESS Then
                TestBase.mReporter.ReportBits(IReporter.ReportWindows.Results, "PIO Direction: " & HexFormat32, direction)
                TestBase.mReporter.ReportBits(IReporter.ReportWindows.Results, "PIO Values: " & HexFormat32, value)
            End If
        End If

        Return retVal

    End Function

    ''' <summary>
    ''' Parameter order is Map Mask, PIO Mask, Direction, Values, matching the order in
    ''' setPIOTest32's constructor. Mapping must succeed before the set call is made.
    ''' </summary>
    Public Overrides Function Write() As Integer

        Dim retVal As Integer

        setReport("")

        ' Firstly read the values and directions 
        mapMask = Parameters(0).Value
        pioMask = Parameters(1).Value
        direction = Parameters(2).Value
        value = Parameters(3).Value

        ' First map the PIO lines as PIO
        retVal = TestEngine.bccmdMapPio32(TestEngine.truetest_handle, mapMask, ALL_LINES_AS_PIO, errLines)

        ' bccmdSetPio32 can refill errLines, overwriting the value from the map call.
        If retVal = TestEngine.BTRC_SUCCESS Then
            ' Now write the lines
            retVal = TestEngine.bccmdSetPio32(TestEngine.truetest_handle, pioMask, direction, value, errLines)
        End If

        Return retVal

    End Function


End Class

''' <summary>
''' Read-only 32-bit test with a single Map Mask parameter.
''' </summary>
Public Class readPIOTest32
    Inherits PIOTest32

    Public Sub New()
        MyBase.New(Test.TestIDs.NOT_RADIOTEST_READ_PIO, "Read PIO")

        ' The default 0x0FFF0000 has bits 16 to 27 set.
        Parameters.Add(New TestParameter("Map Mask (hex)", &HFFF0000UL, TestParameter.eDataType.dtUInt32_HEX))
    End Sub

    ''' <summary>
    ''' Runs the inherited map-and-read sequence; the report text is set only on failure.
    ''' </summary>
    Public Overrides Function PerformTest() As Integer
        Dim retVal As Integer

        retVal = Read()

        If retVal <> TestEngine.BTRC_SUCCESS Then
            ' With errLines = &H30000 this gives "Read PIO {0}: Lines could not be read
            ' 0x00030000". The {0} is left in the text, and errLines is printed even if only the
            ' read call failed after a successful map.
            setReport(Name & " {0}: Lines could not be read " & String.Format(HexFormat32, errLines))
        End If

        Return retVal
    End Function

End Class

''' <summary>
''' 16-bit read with no parameters.
''' </summary>
Public Class readPIOTest16
    Inherits PIOTest16

    Public Sub New()
        MyBase.New(Test.TestIDs.NOT_RADIOTEST_READ_PIO, "Read PIO")
    End Sub

    Public Overrides Function PerformTest() As Integer
        Dim retVal As Integer

        retVal = Read()

        If retVal <> TestEngine.BTRC_SUCCESS Then
            ' On failure the report is only the name plus a literal {0}, with no line detail,
            ' because the 16-bit calls return none.
            setReport(Name & " {0}")
        End If

        Return retVal
    End Function

End Class

''' <summary>
''' 32-bit set test. It writes the lines and then reads them back, so the reported direction and
''' values are the device's state after the write.
''' </summary>
Public Class setPIOTest32
    Inherits PIOTest32

    Public Sub New()
        MyBase.New(Test.TestIDs.NOT_RADIOTEST_SET_PIO, "Set PIO")

        Parameters.Add(New TestParameter("Map Mask (hex)", &HFFF0000UL, TestParameter.eDataType.dtUInt32_HEX))
        ' Defaults: PIO Mask 0x0FFFFFFF covers bits 0 to 27, Direction has all 32 bits set, and
        ' Values is zero.
        Parameters.Add(New TestParameter("PIO Mask (hex)", &HFFFFFFFUL, TestParameter.eDataType.dtUInt32_HEX))
        Parameters.Add(New TestParameter("Direction (hex)", &HFFFFFFFFUL, TestParameter.eDataType.dtUInt32_HEX))
        Parameters.Add(New TestParameter("Values (hex)", 0, TestParameter.eDataType.dtUInt32_HEX))

    End Sub

    ''' <summary>
    ''' Write maps and sets the lines, and Read then maps again and reads. The first non-success
    ''' code stops the sequence and becomes the result.
    ''' </summary>
    Public Overrides Function PerformTest() As Integer
        Dim retVal As Integer

        ' Set the requested PIOs
        retVal = Write()

        ' Then read back the values and directions 
        If retVal = TestEngine.BTRC_SUCCESS Then
            ' Read maps again with Parameters(0) and overwrites direction, value and errLines with
            ' the read-back results.
            retVal = Read()
        End If

        If retVal <> TestEngine.BTRC_SUCCESS Then
            ' errLines comes from whichever map or set call ran last.
            setReport(Name & " {0}: Lines could not be set " & String.Format(HexFormat32, errLines))
        End If

        Return retVal
    End Function


End Class

''' <summary>
''' 16-bit set test using Mask and Values parameters in the order PIOTest16.Write expects.
''' </summary>
Public Class setPIOTest16
    Inherits PIOTest16

    Public Sub New()
        MyBase.New(Test.TestIDs.NOT_RADIOTEST_SET_PIO, "Set PIO")

        ' Both parameters are 16-bit hex, matching the UInt16 locals used by PIOTest16.Read.
        Parameters.Add(New TestParameter("Mask (hex)", &HFFFF, TestParameter.eDataType.dtUInt16_HEX))

        Parameters.Add(New TestParameter("Values (hex)", 0, TestParameter.eDataType.dtUInt16_HEX))
    End Sub

    ''' <summary>
    ''' Write, then read back only if the write succeeded. On any failure the report is the name
    ''' plus {0}.
    ''' </summary>
    Public Overrides Function PerformTest() As Integer
        Dim retVal As Integer

        ' Set the requested PIOs
        retVal = Write()

        ' Then read back the values and directions 
        If retVal = TestEngine.BTRC_SUCCESS Then
            retVal = Read()
        End If

        If retVal <> TestEngine.BTRC_SUCCESS Then
            setReport(Name & " {0}")
        End If

        Return retVal
    End Function


End Class

''' <summary>
''' Runs the chip version query and returns its code; the report text is always empty.
''' </summary>
Public Class readChipVersionTest
    Inherits Test

    Public Sub New()
        MyBase.New(Test.TestIDs.NOT_RADIOTEST_READ_FW_VERSION, "Read chip version")
    End Sub

    Protected Overrides Function GetReport() As String
        Return ""
    End Function

    Public Overrides Function PerformTest() As Integer
        Return TestEngine.GetChipVersion()
    End Function

End Class

''' <summary>
''' Calibrates the crystal trim. It computes an offset from a measured and a nominal frequency,
''' writes it to persistent storage, and warm-resets the device so the new value takes effect.
''' </summary>
Public Class setXtalOffsetTest
    Inherits Test

    ' "Utility/PSKEY_ANA_FTRIM_OFFSET"
    Private Const PSKEY_ANA_FTRIM_OFFSET As UInt32 = 9619

    ' Determine if the current platform is supported...
    Private ReadOnly mSupported As Boolean

    ''' <summary>
    ''' Both frequency parameters default to 2441.0 MHz. Support is tested once here by trying to
    ''' read the offset key, and the result is fixed for the object's lifetime.
    ''' </summary>
    Public Sub New()
        MyBase.New(Test.TestIDs.NOT_RADIOTEST_SET_XTAL_OFFSET, "Set Xtal Offset")

        Parameters.Add(New TestParameter("Nominal Freq. (MHz)", 2441.0, TestParameter.eDataType.dtFloat))
        Parameters.Add(New TestParameter("Actual Freq. (MHz)", 2441.0, TestParameter.eDataType.dtFloat))


        ' Determine if the platform is supported by seeing if we can read the
        ' PSKEY_ANA_FTRIM_OFFSET key.
        Dim pskeyVal(1) As UInt16
        Dim storageType As UInt16
        Dim retVal As Integer
        ' Reads one word into a two-element buffer; the word and storageType are ignored, and only
        ' the return code is kept.
        retVal = TestEngine.psRead(TestEngine.truetest_handle, PSKEY_ANA_FTRIM_OFFSET, PS_STORES_R, 1, pskeyVal, storageType)
        mSupported = (retVal = TestEngine.BTRC_SUCCESS)
    End Sub

    ''' <summary>
    ''' Lets the caller know whether the key was readable when the object was built.
    ''' </summary>
    Public Overrides Function GetExecuteValidity() As Boolean
        Return mSupported
    End Function

    Protected Overrides Function GetReport() As String
        Return ""
    End Function

    ''' <summary>
    ''' A chain of steps, each run only after the one before succeeds: read the current offset,
    ''' compute the new one, write it, then warm reset. retVal holds the last code, so the first
    ''' failure is what is returned.
    ''' </summary>
    Public Overrides Function PerformTest() As Integer
        Dim offset As Int16 = 0
        Dim nominalFreq As Double
        Dim actualFreq As Double
        Dim retVal As Integer = 0
        Dim success As Boolean = True

        TestBase.mReporter.Report(IReporter.ReportWindows.Results, "Setting the XTAL offset...")

        ' Read the current offset.
        retVal = TestEngine.psReadXtalOffset(TestEngine.truetest_handle, offset)
        TestBase.mReporter.Report(IReporter.ReportWindows.Results, _
            String.Format("    Current offset (read from PSKEY): {0}", offset))
        ' The current offset is printed before retVal is checked, so a failed read prints the
        ' initial value 0.
        If (retVal <> TestEngine.BTRC_SUCCESS) Then
            TestBase.mReporter.Report(IReporter.ReportWindows.Results, _
                "Unable to read the current offset PSKEY value")
        ElseIf (offset <> 0) Then
            ' Can't re-calibrate if the offset is non-zero already...
            MsgBox("The current offset is non-zero. Reset it to zero with PSTool / PSCli before trying again.", _
                MsgBoxStyle.Exclamation, "Current offset non-zero")
            ' A non-zero offset ends the run, and the final summary is skipped. retVal still holds
            ' the successful read code, so the run returns success.
            success = False
            TestBase.mReporter.Report(IReporter.ReportWindows.Results, _
                "Operation aborted")
        Else
            ' Set the offset.
            nominalFreq = Parameters(0).ValueDouble
            actualFreq = Parameters(1).ValueDouble
            ' Overwrites offset with the computed value. A failure here skips both the write and
            ' the reset.
            retVal = TestEngine.radiotestCalcXtalOffset(nominalFreq, actualFreq, offset)
            TestBase.mReporter.Report(IReporter.ReportWindows.Results, _
                String.Format("    Nominal frequency (MHz): {0}", nominalFreq))
            TestBase.mReporter.Report(IReporter.ReportWindows.Results, _
                String.Format("    Actual frequency (MHz): {0}", actualFreq))
            If (retVal <> TestEngine.BTRC_SUCCESS) Then
                TestBase.mReporter.Report(IReporter.ReportWindows.Results, _
                    "Either the input frequencies were zero or the resulting offset calculation was invalid")
            Else
                TestBase.mReporter.Report(IReporter.ReportWindows.Results, _
                    String.Format("    Calculated offset: {0}", offset))
                ' Reached only with a successfully computed offset.
                retVal = TestEngine.psWriteXtalOffset(TestEngine.truetest_handle, offset)
                If (retVal <> TestEngine.BTRC_SUCCESS) Then
                    TestBase.mReporter.Report(IReporter.ReportWindows.Results, _
                        "Unable to write the offset value PSKEY")
                Else
                    ' Perform a warm reset, to apply the new trim value.
                    TestBase.mReporter.Report(IReporter.ReportWindows.Results, _
                        "Performing a warm reset...")
                    ' The 2000 is passed straight to the reset call.
                    retVal = TestEngine.bccmdSetWarmReset(TestEngine.truetest_handle, 2000)
                    If (retVal <> TestEngine.BTRC_SUCCESS) Then
                        TestBase.mReporter.Report(IReporter.ReportWindows.Results, _
                            "Warm reset failed")
                    End If
                End If
            End If
        End If

        ' The summary is printed for every path except the non-zero-offset abort. It reports
        ' success or failure from the last code that was set.
        If (success) Then
            If (retVal = BTRC_SUCCESS) Then
                TestBase.mReporter.Report(IReporter.ReportWindows.Results, _
                    "The operation was successful")
            Else
                TestBase.mReporter.Report(IReporter.ReportWindows.Results, _
                    "The operation failed")
            End If
        End If

        Return retVal
    End Function
End Class

''' <summary>
''' Reports how far the device's frequency is from a nominal one. Support requires a BC04-family
''' chip and a working reference RSSI measurement at construction time.
''' </summary>
Public Class getFreqOffsetTest
    Inherits Test

    ' Determine if the current platform is supported...
    Private ReadOnly mSupported As Boolean

    Public Sub New()
        MyBase.New(65, "Get Freq. Offset")
        Parameters.Add(New TestParameter("Nominal Freq. (MHz)", DEFAULT_LO_FREQ, TestParameter.eDataType.dtUInt32))

        ' rssiDbm is filled by the probe and then discarded.
        Dim rssiDbm As Double

        ' Determine if the platform is supported
        If TestEngine.ChipFamily <> eChipFamily.BC04 _
                OrElse TestEngine.refEpGetRssiDbm(TestEngine.truetest_handle, _
                DEFAULT_LO_FREQ, 50.0, rssiDbm) <> TestEngine.BTRC_SUCCESS Then
            ' OrElse short-circuits, so the RSSI probe runs only on BC04 chips; any other family
            ' is unsupported without touching the reference endpoint.
            mSupported = False
        Else
            mSupported = True
        End If
    End Sub

    Public Overrides Function GetExecuteValidity() As Boolean
        Return mSupported
    End Function

    Public Overrides Function PerformTest() As Integer
        ' The nominal MHz value is narrowed to UInt16.
        Dim freq As UInt16 = Parameters(0).Value
        Dim freqOffsetPpm As Double
        Dim retVal As Integer

        ' Try and fix a frequency on the device so that we can tell how close it
        ' is to what frequency wanted.
        retVal = TestEngine.radiotestRxdata1(TestEngine.truetest_handle, freq, _
            TestEngine.RADIOTEST_ARG_NONE, TestEngine.RADIOTEST_ARG_NONE)
        ' The offset is read only after RXDATA1 succeeds; otherwise that command's failure code is
        ' returned.
        If (retVal <> TestEngine.BTRC_SUCCESS) Then
            TestBase.mReporter.Report(IReporter.ReportWindows.Results, _
                "RXDATA1 failed")
        Else
            TestBase.mReporter.Report(IReporter.ReportWindows.Results, _
                "RXDATA1 successful")
            ' Find out the frequency offset (read from RAM key)
            retVal = TestEngine.get_freq_offset(TestEngine.truetest_handle, freqOffsetPpm, 100)
            If (retVal = TestEngine.BTRC_SUCCESS) Then
                ' Note: freq has been set in bccmdRxdata1 to the nearest whole MHz value.
                Dim freqOffsetKHz As Double = PpmToKhzOffset(freq * 1000UI, freqOffsetPpm)
                TestBase.mReporter.Report(IReporter.ReportWindows.Results, _
                    String.Format("    Approx. frequency offset (kHz): {0:f3}", freqOffsetKHz))
            End If
        End If

        Return retVal
    End Function

    ''' <summary>
    ''' Scales a ppm value to kHz at the given carrier frequency in kHz.
    ''' </summary>
    Private Function PpmToKhzOffset(ByVal freqKhz As UInt32, ByVal ppm As Double) As Double
        Return freqKhz * ppm / 1000000
    End Function
End Class


''' <summary>
''' Sets the crystal frequency trim and prints the resulting MIB value. It is supported only when
''' TestEngine.ChipFamily is HYDRA.
''' </summary>
Public Class setHcFreqTrimTest
    Inherits Test

    ' Determine if the current platform is supported...
    Private ReadOnly mSupported As Boolean

    Public Sub New()
        MyBase.New(Test.TestIDs.NOT_RADIOTEST_SET_HC_XTAL_TRIM, "Set Freq. trim")

        ' One byte-sized hex parameter with default 0x32.
        Parameters.Add(New TestParameter("Freq. Trim (hex)", &H32, TestParameter.eDataType.dtUInt8_HEX))

        ' Determine if the platform is supported
        If TestEngine.ChipFamily <> eChipFamily.HYDRA Then
            mSupported = False
        Else
            mSupported = True
        End If
    End Sub

    Public Overrides Function GetExecuteValidity() As Boolean
        Return mSupported
    End Function

    Public Overrides Function PerformTest() As Integer
        Dim retTrim As Int16
        Dim retVal As Integer
        ' The byte parameter is widened into UInt16 for the call; retTrim receives the value the
        ' device reports back.
        Dim trimVal As UInt16 = Parameters(0).Value

        retVal = TestEngine.teMcSetXtalFreqTrim(TestEngine.truetest_handle, trimVal, retTrim)
        If (retVal = TestEngine.BTRC_SUCCESS) Then
            ' For a trim of 0x32 the line shows 0x32 (50) followed by the returned value in hex
            ' and decimal.
            TestBase.mReporter.Report(IReporter.ReportWindows.Results, _
                String.Format("    XtalFreqTrim MIB value for trim value 0x{0:X2} ({1}) = 0x{2:X2} ({3})", _
                trimVal, trimVal, retTrim, retTrim))
        End If

        Return retVal
    End Function
End Class

''' <summary>
''' Requests the radio status array and prints its ten entries.
''' </summary>
Public Class radioStatusFullTest
    Inherits radioTest

    Sub New()
        MyBase.New(Test.TestIDs.RADIOTEST_RADIO_STATUS_ARRAY, "RADIO STATUS FULL")

        ' Sets the inherited mRequiresHq flag, as provokeFaultTest and bleRadioRxTest also do.
        mRequiresHq = True
    End Sub

    Public Overrides Function PerformTest() As Integer
        ' Buffer to hold the returned array of information
        Dim radioStatus(10) As UInt16

        Dim retVal As Integer
        ' Starts the status request. The array is fetched only when this returns 1.
        retVal = TestEngine.radiotestRadioStatusArray(TestEngine.truetest_handle)

        ' Process  the event
        If retVal = 1 Then
            ' Fills radioStatus within RADIOTEST_TIMEOUT. The buffer has 11 elements (0 to 10),
            ' and indices 0 to 9 are printed.
            retVal = TestEngine.hqGetRadioStatusArray(TestEngine.truetest_handle, radioStatus, RADIOTEST_TIMEOUT)
        End If

        ' Printing also depends on a return value of 1; any other code is returned unchanged.
        If retVal = 1 Then
            TestBase.mReporter.Report(IReporter.ReportWindows.Results, "Radio Status Full Report:")
            TestBase.mReporter.Report(IReporter.ReportWindows.Results, String.Format("    Internal transmission level: {0}", radioStatus(0)))
            TestBase.mReporter.Report(IReporter.ReportWindows.Results, String.Format("    External transmission level: {0}", radioStatus(1)))
            TestBase.mReporter.Report(IReporter.ReportWindows.Results, String.Format("    Internal receiver gain: {0}", radioStatus(2)))
            TestBase.mReporter.Report(IReporter.ReportWindows.Results, String.Format("    Local oscillator level: {0}", radioStatus(3)))
            TestBase.mReporter.Report(IReporter.ReportWindows.Results, String.Format("    IQ trim: 0x{0:X}", radioStatus(4)))
            TestBase.mReporter.Report(IReporter.ReportWindows.Results, String.Format("    Signal/image ratio for IQ trim: {0}", radioStatus(5)))
            TestBase.mReporter.Report(IReporter.ReportWindows.Results, String.Format("    Internal receiver attenuation: {0}", radioStatus(6)))
            TestBase.mReporter.Report(IReporter.ReportWindows.Results, String.Format("    Local Oscillator Amplitude: {0}", radioStatus(7)))
            TestBase.mReporter.Report(IReporter.ReportWindows.Results, String.Format("    Frequency Error: 0x{0:X}", radioStatus(8)))
            TestBase.mReporter.Report(IReporter.ReportWindows.Results, String.Format("    Receive Frequency Error: {0}", radioStatus(9)))
        End If

        Return retVal
    End Function
End Class

''' <summary>
''' Sends a fault code to the device and includes that code in its report.
''' </summary>
Public Class provokeFaultTest
    Inherits Test

    Private faultToProvoke As UInt16

    Public Sub New()
        MyBase.New(Test.TestIDs.NOT_RADIOTEST_PROVOKE_FAULT, "Provoke Fault")

        Parameters.Add(New TestParameter("Fault (hex)", 0, TestParameter.eDataType.dtUInt8_HEX))
        mRequiresHq = True
    End Sub

    Protected Overrides Function GetReport() As String
        ' The first Format leaves {{0}} as a literal {0}. For example, fault 0x1F gives "Provoke
        ' Fault 0x1F {0}". Before the first run faultToProvoke is 0.
        Return String.Format(Name & " 0x{0:X} {{0}}", faultToProvoke)
    End Function

    Public Overrides Function PerformTest() As Integer
        ' Stored in the field so that GetReport can show the code that was sent.
        faultToProvoke = Parameters(0).Value
        Return TestEngine.bccmdProvokeFault(TestEngine.truetest_handle, faultToProvoke)
    End Function

End Class

''' <summary>
''' Makes the device connectable and then enables device-under-test mode. The outcome of the first
''' step is appended to the report.
''' </summary>
Public Class enableDUTModeTest
    Inherits Test

    Private extraResult As String

    Public Sub New()
        MyBase.New(Test.TestIDs.NOT_RADIOTEST_ENABLE_DUT_MODE, "ENABLE DUT MODE")
        extraResult = ""
    End Sub

    Protected Overrides Function GetReport() As String
        ' extraResult follows the {0} slot; every path through PerformTest assigns it before
        ' returning.
        Return Name & " {0}" & extraResult
    End Function

    Public Overrides Function PerformTest() As Integer
        Dim btrc As Integer

        ' Success and code 2 both continue to the DUT-mode command, with different report
        ' suffixes. Any other code stops the run and is returned.
        btrc = TestEngine.bccmdEnableDeviceConnect(TestEngine.truetest_handle)

        If btrc = TestEngine.BTRC_SUCCESS Then
            extraResult = " (Device made connectable)"
        ElseIf btrc = 2 Then
            extraResult = " (Device not made connectable)"
        Else
            extraResult = " (Enable Dev Connect error)"
            Return btrc
        End If

        ' The DUT-mode command's code replaces the connect result as the return value.
        btrc = TestEngine.bccmdEnableDeviceUnderTestMode(TestEngine.truetest_handle)

        Return btrc
    End Function
End Class

''' <summary>
''' Base for BLE test-mode commands. Any BLE test that starts a new command first ends the active
''' one, and a receive test's packet count is read when it ends.
''' </summary>
Public MustInherit Class bleRadioTest
    Inherits Test

    Protected Const PKT_REPORT_TIMEOUT_MS As Integer = 200

    ''' <summary>
    ''' Shared by all BLE tests and instances. It holds the last command that started successfully,
    ''' or RADIOTEST_ARG_NONE when nothing is running.
    ''' </summary>
    Protected Shared lastGoodCommand As UInt16

    Public Sub New(ByVal id As Integer, ByVal name As String)
        MyBase.New(id, name)
        ' Building any BLE test resets the shared state for all of them.
        lastGoodCommand = TestEngine.RADIOTEST_ARG_NONE
    End Sub

    ''' <summary>
    ''' Sends one BLE command and records it only on success, so a failed start leaves the previous
    ''' record unchanged.
    ''' </summary>
    Protected Overloads Function runTestCommand(ByVal command As BleRadioTestCommands, ByVal channel As Byte, ByVal txLen As Byte, ByVal txPayload As Byte) As Integer
        runTestCommand = TestEngine.radiotestBle(TestEngine.truetest_handle, command, channel, txLen, txPayload)
        If runTestCommand = TestEngine.BTRC_SUCCESS Then
            lastGoodCommand = command
        End If
    End Function

    ''' <summary>
    ''' Sends TEST_END. If that succeeds after a TEST_RX, it then fetches the received packet count
    ''' within PKT_REPORT_TIMEOUT_MS.
    ''' </summary>
    Protected Function testEndAndReport() As Integer
        Dim numPkts As UInt16

        testEndAndReport = TestEngine.radiotestBle(TestEngine.truetest_handle, BleRadioTestCommands.TEST_END, TestEngine.RADIOTEST_ARG_NONE, TestEngine.RADIOTEST_ARG_NONE, TestEngine.RADIOTEST_ARG_NONE)

        If testEndAndReport = TestEngine.BTRC_SUCCESS Then
            ' Only a receive test has a packet count to fetch; after a TX test only the end
            ' command is sent.
            If lastGoodCommand = BleRadioTestCommands.TEST_RX Then
                testEndAndReport = TestEngine.hqGetBleRxPktCount(TestEngine.truetest_handle, PKT_REPORT_TIMEOUT_MS, numPkts)
                If testEndAndReport = TestEngine.BTRC_SUCCESS Then
                    TestBase.mReporter.Report(IReporter.ReportWindows.Results, String.Format("Received packet count: {0}", numPkts))
                End If
            End If
            ' Cleared whenever TEST_END succeeds, even if the count fetch failed. If TEST_END
            ' fails the record stays set, so the next start tries to end the test again.
            lastGoodCommand = TestEngine.RADIOTEST_ARG_NONE
        End If
    End Function

    ''' <summary>
    ''' Also clears the shared record when the framework resets a test.
    ''' </summary>
    Public Overrides Sub Reset()
        MyBase.Reset()
        lastGoodCommand = TestEngine.RADIOTEST_ARG_NONE
    End Sub
End Class

''' <summary>
''' Starts BLE transmission with a channel, a payload length and a bit-pattern selection. All three
''' are passed as bytes.
''' </summary>
Public Class bleRadioTxTest
    Inherits bleRadioTest
    Sub New()
        MyBase.New(Test.TestIDs.NOT_RADIOTEST_BLE_TEST_TX, "BLE TEST TX")
        Parameters.Add(New TestParameter("Channel (0-39)", 0, TestParameter.eDataType.dtUInt32))
        Parameters.Add(New TestParameter("Length (0-37)", 37, TestParameter.eDataType.dtUInt32))
        Parameters.Add(New TestParameter("Bit pattern (0-7)", 0, TestParameter.eDataType.dtUInt32))
    End Sub

    Public Overrides Function PerformTest() As Integer
        ' Ends any running BLE test first. The comparison relies on command codes being greater
        ' than RADIOTEST_ARG_NONE.
        If lastGoodCommand > RADIOTEST_ARG_NONE Then
            PerformTest = testEndAndReport()
        Else
            PerformTest = BTRC_SUCCESS
        End If

        ' TX starts only if the previous test ended successfully or none was running.
        If PerformTest = BTRC_SUCCESS Then
            PerformTest = runTestCommand(BleRadioTestCommands.TEST_TX, Parameters(0).Value, Parameters(1).Value, Parameters(2).Value)
        End If
    End Function
End Class

''' <summary>
''' Starts BLE reception. Its second parameter sets the continuous reporting period.
''' </summary>
Public Class bleRadioRxTest
    Inherits bleRadioTest
    Sub New()
        MyBase.New(Test.TestIDs.NOT_RADIOTEST_BLE_TEST_RX, "BLE TEST RX")
        Parameters.Add(New TestParameter("Channel (0-39)", 0, TestParameter.eDataType.dtUInt32))
        Parameters.Add(New TestParameter("Report Int (s)", 0, TestParameter.eDataType.dtUInt32))
        mRequiresHq = True
    End Sub

    ''' <summary>
    ''' Seconds to milliseconds: 5 gives 5000 and 0 gives 0. CUShort throws OverflowException above
    ''' 65535.
    ''' </summary>
    Public Overrides Function GetContinuousTestPeriod() As Integer
        Return CUShort(Parameters(1).Value) * 1000
    End Function

    ''' <summary>
    ''' Same end-then-start sequence as the TX test, with length and payload set to
    ''' RADIOTEST_ARG_NONE.
    ''' </summary>
    Public Overrides Function PerformTest() As Integer
        If lastGoodCommand > RADIOTEST_ARG_NONE Then
            PerformTest = testEndAndReport()
        Else
            PerformTest = BTRC_SUCCESS
        End If

        If PerformTest = BTRC_SUCCESS Then
            PerformTest = runTestCommand(BleRadioTestCommands.TEST_RX, Parameters(0).Value, RADIOTEST_ARG_NONE, RADIOTEST_ARG_NONE)
        End If
    End Function

    ''' <summary>
    ''' Each period ends the receive test, which prints the packets counted since the last start,
    ''' and then restarts reception on the same channel. If RX is not the active command, nothing is
    ''' sent and the default 0 is returned.
    ''' </summary>
    Public Overrides Function PerformContinuousTest() As Integer
        If lastGoodCommand = BleRadioTestCommands.TEST_RX Then
            PerformContinuousTest = testEndAndReport()
            If PerformContinuousTest = BTRC_SUCCESS Then
                PerformContinuousTest = runTestCommand(BleRadioTestCommands.TEST_RX, Parameters(0).Value, RADIOTEST_ARG_NONE, RADIOTEST_ARG_NONE)
            End If
        End If
    End Function
End Class

''' <summary>
''' Ends the active BLE test, printing the packet count if it was a receive test. When nothing is
''' running it still sends TEST_END.
''' </summary>
Public Class bleRadioEndTest
    Inherits bleRadioTest
    Sub New()
        MyBase.New(Test.TestIDs.NOT_RADIOTEST_BLE_TEST_END, "BLE TEST END")
    End Sub

    Public Overrides Function PerformTest() As Integer
        Return testEndAndReport()
    End Function
End Class
