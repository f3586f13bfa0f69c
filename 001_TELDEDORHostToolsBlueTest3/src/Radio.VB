Option Strict On
Option Explicit On

Imports TELDEDOR.HostTools.Common.TestControl

'Contains the radio test definitions

Public MustInherit Class Test
    Inherits TestBase

    'constants
    'BlueTest uses 2441MHz as the default "target" RF frequency.
    Protected Const DEFAULT_LO_FREQ As Integer = 2441

    'BlueTest uses 0xFF32 as the default "target" RF power.
    '  This value represents a good external PA (13dbm) and low
    'internal attenuation (1dbm)
    Protected Const DEFAULT_POWER As Integer = &HFF32

    'BlueTest uses a 3 second timeout for all radio tests.  Communications
    ' with the BC7 part are typically sub-millisecond.  A short timeout is
    ' especially useful when debugging radio tests, allowing the user to
    ' inspect the debugger output if a TestEngine assert has occurred.
    Protected Const RADIOTEST_TIMEOUT As Integer = 3000

    Protected Const PS_STORES_R As UShort = 4

    Protected Enum BleRadioTestCommands As UShort
        TEST_END = 0
        TEST_RX = 1
        TEST_TX = 2
    End Enum

    'IDs
    Enum TestIDs

        ' Radio Tests 
        RADIOTEST_PAUSE = 0                      ' radiotestPause() fn
        RADIOTEST_TXSTART = 1                    ' radiotestTxstart() fn
        RADIOTEST_RXSTART1 = 2                   ' radiotestRxstart1() fn
        RADIOTEST_RXSTART2 = 3                   ' radiotestRxstart2() fn
        RADIOTEST_TXDATA1 = 4                    ' radiotestTxdata1() fn
        RADIOTEST_TXDATA2 = 5                    ' radiotestTxdata2() fn
        RADIOTEST_TXDATA3 = 6                    ' radiotestTxdata3() fn
        RADIOTEST_TXDATA4 = 7                    ' radiotestTxdata4() fn
        RADIOTEST_RXDATA1 = 8                    ' radiotestRxdata1() fn
        RADIOTEST_RXDATA2 = 9                    ' radiotestRxdata2() fn
        RADIOTEST_DEEP_SLEEP = 10                ' radiotestDeepSleep() fn
        RADIOTEST_PCM_LB = 11                    ' radiotestPcmLB() fn
        RADIOTEST_SETTLE = 12                    ' radiotestSettle() fn
        RADIOTEST_BER1 = 19                      ' radiotestBer1() fn
        RADIOTEST_BER2 = 20                      ' radiotestBer2() fn
        RADIOTEST_LOOP_BACK = 21                 ' radiotestLoopBack() fn
        RADIOTEST_CFG_FREQ = 22                  ' radiotestCfgFreq() fn
        RADIOTEST_CFG_PKT = 23                   ' radiotestCfgPkt() fn
        RADIOTEST_CFG_BIT_ERR = 24               ' radiotestCfgBitErr() fn
        RADIOTEST_BER_LOOP_BACK = 26             ' radiotestBerLoopBack() fn
        RADIOTEST_CFG_TX_IF = 27                 ' radiotestCfgTxIf() fn
        RADIOTEST_PCM_EXT_LB = 28                ' radiotestPcmExtLB() fn
        RADIOTEST_CFG_XTAL_FTRIM = 29            ' radiotestCfgXtalFtrim() fn
        RADIOTEST_CFG_UAP_LAP = 30               ' radiotestCfgUapLap() fn
        RADIOTEST_CFG_IQ_TRIM = 32               ' radiotestCfgIqTrim() fn
        RADIOTEST_CFG_TX_TRIM = 33               ' radiotestCfgTxTrim() fn
        RADIOTEST_RADIO_STATUS = 34              ' radiotestRadioStatus() fn
        RADIOTEST_CFG_LO_LVL = 35                ' radiotestCfgLoLvl() fn
        RADIOTEST_RADIO_STATUS_ARRAY = 39        ' radiotestRadioStatusArray() fn

        ' Radio Tests added for hcf version 49
        RADIOTEST_PCM_TONE = 41                  ' radiotestPcmTone() fn
        RADIOTEST_CTS_RTS_LB = 42                ' radiotestCtsRtsLb() fn
        RADIOTEST_PCM_TIMING_IN = 43             ' radiotestPcmTimingIn fn

        ' Radio Tests added for hcf version 41
        RADIOTEST_CFG_HOPPING_SEQUENCE = 45      ' radiotestCfgHoppingSequence() fn
        RADIOTEST_CODEC_STEREO_LB = 48           ' radiotestCodecStereoLB() fn
        RADIOTEST_CFG_TX_PA_ATTEN = 49           ' radiotestCfgTxPaAtten fn
        RADIOTEST_CFG_FREQ_MS = 50               ' radiotestCfgFreqMs fn
        RADIOTEST_PCM_TONE_STEREO = 51           ' radiotestPcmToneStereo fn

        ' Radio Tests added for phase2 hcf
        RADIOTEST_CFG_TXPOWER = 52               ' radiotestCfgTxPower fn

        'New tests
        RADIOTEST_PCM_LB_IF = 53                 ' radiotestPcmLB() fn
        RADIOTEST_PCM_TONE_IF = 54               ' radiotestPcmToneIf fn
        RADIOTEST_PCM_EXT_LB_IF = 55             ' radiotestPcmExtLBIf() fn
        RADIOTEST_PCM_TIMING_IN_IF = 56          ' radiotestPcmTimingInIf fn

        'The test ID for the last radio test as defined in the radio test engine
        RADIOTEST_LAST_COMMAND = RADIOTEST_PCM_TIMING_IN_IF

        ' Non-Radio Tests
        NOT_RADIOTEST_SET_PIO = 57
        NOT_RADIOTEST_READ_PIO
        NOT_RADIOTEST_PROVOKE_FAULT
        NOT_RADIOTEST_READ_FW_VERSION
        NOT_RADIOTEST_ENABLE_DUT_MODE
        NOT_RADIOTEST_BLE_TEST_TX
        NOT_RADIOTEST_BLE_TEST_RX
        NOT_RADIOTEST_BLE_TEST_END
        NOT_RADIOTEST_SET_XTAL_OFFSET
        NOT_RADIOTEST_SET_HC_XTAL_TRIM
    End Enum

    Protected Shared ReadOnly Property TestEngine() As Truetest
        Get
            Return DirectCast(mDeviceControl, Truetest)
        End Get
    End Property

    Public ReadOnly Property RequiresHq() As Boolean
        Get
            Return mRequiresHq
        End Get
    End Property

    Protected Overrides Function GetReport() As String
        Return Name + " {0}"
    End Function

    Public Overrides Function RunTest(ByRef report As String) As Integer
        Dim result As Integer = PerformTest()
        report = GetReport()
        Return result
    End Function

    Public Overrides Function PerformTest() As Integer
        Return -1
    End Function

    Public Overrides Function PerformContinuousTest() As Integer
        Return -1
    End Function

    Public Overrides Function GetExecuteValidity() As Boolean
        Return True
    End Function

    Public Sub New(ByVal id As Integer, ByVal name As String)
        MyBase.New(id, name)
    End Sub

    Protected mRequiresHq As Boolean

End Class

Public MustInherit Class radioTest
    Inherits Test

    ' The following functions are used to extract only part of test parameters
    ' Note:  It is sometimes necessary to return a short value to a long
    ' parameter because of the way they are stored in the external XML file.

    Protected Function intPA(ByVal paramIndex As Integer) As UShort
        Dim paValue As UShort = 0
        If Parameters(paramIndex) IsNot Nothing AndAlso Parameters(paramIndex).Type = TestParameter.eDataType.TYPE_ULONG Then
            paValue = CUShort(CUShort(Parameters(paramIndex).Value) And &HFF)
        End If
        Return paValue
    End Function

    Protected Function extPA(ByVal paramIndex As Integer) As UShort
        Dim paValue As UShort = 0
        If Parameters(paramIndex) IsNot Nothing AndAlso Parameters(paramIndex).Type = TestParameter.eDataType.TYPE_ULONG Then
            paValue = CUShort(Parameters(paramIndex).Value) >> 8
        End If
        Return paValue
    End Function

    Public Sub New(ByVal id As Integer, ByVal name As String)
        MyBase.New(id, name)
    End Sub

    Protected Overrides Function GetReport() As String
        Return "Radio Test " + Name + " {0}"
    End Function

End Class

Public MustInherit Class ctsRadioTest
    Inherits radioTest

    Protected Const dataArraySize As Integer = 64

    'Continuous Test (CTS) Function Arguments

    Protected dataArrayUI(dataArraySize) As UInteger
    Protected dataArrayUS(dataArraySize) As UShort

    Public Sub New(ByVal id As Integer, ByVal name As String)
        MyBase.New(id, name)
    End Sub

    Public Overrides Function GetContinuousTestPeriod() As Integer
        Return 500
    End Function

End Class

'***pause command

Public Class pauseTest
    Inherits radioTest

    Public Sub New()
        MyBase.New(Test.TestIDs.RADIOTEST_PAUSE, "PAUSE")
    End Sub

    Public Overrides Function PerformTest() As Integer
        Return radiotestPause(Test.TestEngine.truetest_handle)
    End Function
End Class

' radioStatus command
Public Class radioStatusTest
    Inherits radioTest

    Public Sub New()
        MyBase.New(Test.TestIDs.RADIOTEST_RADIO_STATUS, "RADIO STATUS")
        mRequiresHq = True
    End Sub

    Public Overrides Function PerformTest() As Integer
        Dim radioSs As UShort() = New UShort(7) {}
        Dim success As Integer = radiotestRadioStatus(Test.TestEngine.truetest_handle)
        If (success = 1) Then
            success = hqGetRadioStatus(Test.TestEngine.truetest_handle, radioSs, RadioTest.RADIOTEST_TIMEOUT)
        End If

        If (success = 1) Then
            ' Report the returned values
            mReporter.Report(IReporter.ReportWindows.Bluetest, "Radio Status Report:")
            mReporter.Report(IReporter.ReportWindows.Bluetest, String.Format("    Internal transmission level: {0}.", radioSs(0)))
            mReporter.Report(IReporter.ReportWindows.Bluetest, String.Format("    External transmission level: {0}.", radioSs(1)))
            mReporter.Report(IReporter.ReportWindows.Bluetest, String.Format("    Internal receiver gain: {0}.", radioSs(2)))
            mReporter.Report(IReporter.ReportWindows.Bluetest, String.Format("    Internal receiver attenuation: {0}.", radioSs(3)))
            mReporter.Report(IReporter.ReportWindows.Bluetest, String.Format("    Local oscillator level: {0}.", radioSs(4)))
            mReporter.Report(IReporter.ReportWindows.Bluetest, String.Format("    IQ trim: 0x{0:X}", radioSs(5)))
            mReporter.Report(IReporter.ReportWindows.Bluetest, String.Format("    Signal/image ratio for IQ trim: {0}.", radioSs(6)))
        End If

        Return success
    End Function
End Class
'radioStatusTest

' txstart command
Public Class txStartTest
    Inherits radioTest

    Public Sub New()
        MyBase.New(Test.TestIDs.RADIOTEST_TXSTART, "TXSTART")
        Parameters.Add(New TestParameter("LO Freq. (MHz)", DEFAULT_LO_FREQ, TestParameter.eDataType.TYPE_UINT))
        Parameters.Add(New TestParameter("Power (Ext,Int)", DEFAULT_POWER, TestParameter.eDataType.TYPE_ULONG))
        Parameters.Add(New TestParameter("Modulat'n Freq.", 0, TestParameter.eDataType.TYPE_SHORT))
    End Sub

    Public Overrides Function PerformTest() As Integer
        Return radiotestTxstart(Test.TestEngine.truetest_handle, CUShort(Parameters(0).Value), Me.intPA(1), Me.extPA(1), CShort(Parameters(2).Value))
    End Function
End Class
' txStartTest

' txData1 command
Public Class txData1Test
    Inherits radioTest

    Public Sub New()
        MyBase.New(Test.TestIDs.RADIOTEST_TXDATA1, "TXDATA1")
        Parameters.Add(New TestParameter("LO Freq. (MHz)", DEFAULT_LO_FREQ, TestParameter.eDataType.TYPE_UINT))
        Parameters.Add(New TestParameter("Power (Ext,Int)", DEFAULT_POWER, TestParameter.eDataType.TYPE_ULONG))
    End Sub

    Public Overrides Function PerformTest() As Integer
        Return radiotestTxdata1(Test.TestEngine.truetest_handle, CUShort(Parameters(0).Value), Me.intPA(1), Me.extPA(1))
    End Function
End Class
' txData1Test

' txData2 command
Public Class txData2Test
    Inherits radioTest

    Public Sub New()
        MyBase.New(Test.TestIDs.RADIOTEST_TXDATA2, "TXDATA2")
        Parameters.Add(New TestParameter("Country Code", 0, TestParameter.eDataType.TYPE_UINT))
        Parameters.Add(New TestParameter("Power (Ext,Int)", DEFAULT_POWER, TestParameter.eDataType.TYPE_ULONG))
    End Sub

    Public Overrides Function PerformTest() As Integer
        Return radiotestTxdata2(Test.TestEngine.truetest_handle, CUShort(Parameters(0).Value), Me.intPA(1), Me.extPA(1))
    End Function
End Class
' txData2Test

' txData3 command
Public Class txData3Test
    Inherits radioTest

    Public Sub New()
        MyBase.New(Test.TestIDs.RADIOTEST_TXDATA3, "TXDATA3")
        Parameters.Add(New TestParameter("LO Freq. (MHz)", DEFAULT_LO_FREQ, TestParameter.eDataType.TYPE_UINT))
        Parameters.Add(New TestParameter("Power (Ext,Int)", DEFAULT_POWER, TestParameter.eDataType.TYPE_ULONG))
    End Sub

    Public Overrides Function PerformTest() As Integer
        Return radiotestTxdata3(Test.TestEngine.truetest_handle, CUShort(Parameters(0).Value), Me.intPA(1), Me.extPA(1))
    End Function
End Class
' txData3Test

' txData4 command
Public Class txData4Test
    Inherits radioTest

    Public Sub New()
        MyBase.New(Test.TestIDs.RADIOTEST_TXDATA4, "TXDATA4")
        Parameters.Add(New TestParameter("LO Freq. (MHz)", DEFAULT_LO_FREQ, TestParameter.eDataType.TYPE_UINT))
        Parameters.Add(New TestParameter("Power (Ext,Int)", DEFAULT_POWER, TestParameter.eDataType.TYPE_ULONG))
    End Sub

    Public Overrides Function PerformTest() As Integer
        Return radiotestTxdata4(Test.TestEngine.truetest_handle, CUShort(Parameters(0).Value), Me.intPA(1), Me.extPA(1))
    End Function
End Class
' txData4Test

' radiotestCfgTxPower fn
Public Class cfgTxPowerTest
    Inherits radioTest

    Public Sub New()
        MyBase.New(Test.TestIDs.RADIOTEST_CFG_TXPOWER, "CFG TX POWER")
        Parameters.Add(New TestParameter("Power target (dBm)", 0, TestParameter.eDataType.TYPE_SHORT))
    End Sub

    Public Overrides Function PerformTest() As Integer
        Return radiotestCfgTxPower(Test.TestEngine.truetest_handle, CShort(Parameters(0).Value))
    End Function
End Class
' cfgTxPowerTest

' rxStart1 command
Public MustInherit Class rxStartTest
    Inherits ctsRadioTest

    Public Sub New(ByVal id As Integer, ByVal name As String)
        MyBase.New(id, name)
        Parameters.Add(New TestParameter("LO Freq. (MHz)", DEFAULT_LO_FREQ, TestParameter.eDataType.TYPE_UINT))
        Parameters.Add(New TestParameter("hi-side", 0, TestParameter.eDataType.TYPE_UBYTE))

        'For BC/HY - 2 parameters RX Attenuation & RX Mix Attn - TEST_00015948
        'These parameters are encoded in parameter RX Attenuation (mpRadioTestCmd.p3)
        Parameters.Add(New TestParameter("RX Attenuation", 0, TestParameter.eDataType.TYPE_UINT))
        Parameters.Add(New TestParameter("RX Mix Attn", 0, TestParameter.eDataType.TYPE_UINT))

        Parameters.Add(New TestParameter("I2I level", 0, TestParameter.eDataType.TYPE_UINT))
    End Sub

    Public Function getRxAttenuation() As Long
        Dim rxAttenuation As Long

        If Test.TestEngine.ChipName = "BC5" Then
            rxAttenuation = ((Parameters(2).Value And &HF) + ((Parameters(3).Value And &H3) << 4) + ((Parameters(4).Value And &H3) << 8))
        Else
            rxAttenuation = Parameters(2).Value
        End If

        Return rxAttenuation
    End Function
End Class

Public Class rxStart1Test
    Inherits rxStartTest

    Public Sub New()
        MyBase.New(Test.TestIDs.RADIOTEST_RXSTART1, "RXSTART1")
    End Sub

    Public Overrides Function PerformTest() As Integer
        Return radiotestRxstart1(Test.TestEngine.truetest_handle, CUShort(Parameters(0).Value), CByte(Parameters(1).Value), CUShort(Me.getRxAttenuation))
    End Function
End Class
' rxStart1Test

' rxStart2 command
Public Class rxStart2Test
    Inherits rxStartTest

    Const RSSI_SAMPLES As UShort = 10

    Public Sub New()
        MyBase.New(Test.TestIDs.RADIOTEST_RXSTART1, "RXSTART2")
        Me.mRequiresHq = True
    End Sub

    Public Overrides Function PerformTest() As Integer
        Return radiotestRxstart2(Test.TestEngine.truetest_handle, CUShort(Parameters(0).Value), CByte(Parameters(1).Value), CUShort(Me.getRxAttenuation), RSSI_SAMPLES)
    End Function

    Public Overrides Function PerformContinuousTest() As Integer
        Dim result As Integer = hqGetRssi(Test.TestEngine.truetest_handle, 1000, RSSI_SAMPLES, Me.dataArrayUS)
        If result = 1 Then
            Dim i As UShort
            For i = 0 To RSSI_SAMPLES - 1
                mReporter.Report(IReporter.ReportWindows.Bluetest, String.Format("RSSI: {0}.", Me.dataArrayUS(i)))
            Next i
        End If
        Return result
    End Function
End Class
' rxStart2Test
