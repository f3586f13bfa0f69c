Option Strict On
Option Explicit On

Imports TELDEDOR.HostTools.Common.TestControl
Imports TELDEDOR.HostTools.Common.Transport
Imports System.Runtime.InteropServices
Imports System.IO

Partial Public Class BlueTest3Control

    Public Sub New()
        InitializeComponent()
        TestEngine = New Truetest(Me)
        ButtonUser1.Text = "Cold Reset"
        ButtonUser2.Text = "Warm Reset"
        Option1.Text = "Standard"
        Option2.Text = "BER"
    End Sub

    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden), _
     System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never), _
     System.ComponentModel.Browsable(False)> _
    Public Overloads Property Transport() As Common.Transport.ITransport
        Get
            Return MyBase.Transport
        End Get
        Set(ByVal value As Common.Transport.ITransport)
            TestEngine.Transport = value
            MyBase.Transport = value
        End Set
    End Property

    Public Shared Function IsDllValid(ByRef errorMessage As String) As Boolean
        Dim dllValid As Boolean
        If File.Exists("TestEngine.dll") Then
            Try
                'Invalid handle
                Dim invalidHandle As UInteger = teGetLastError(0)
                Dim invalidHandleByte As Byte() = BitConverter.GetBytes(invalidHandle)
                Dim invalidHandleSigned As Int32 = BitConverter.ToInt32(invalidHandleByte, 0)
                dllValid = (invalidHandleSigned = -1)
                If Not dllValid Then errorMessage = String.Format("Unexpected response from '{0}'", "TestEngine.dll")
            Catch ex As System.Exception
                errorMessage = ex.Message
            End Try
        Else
            errorMessage = String.Format("File '{0}' not found.", "TestEngine.dll")
        End If
        Return dllValid
    End Function

    Private Property TestEngine() As Truetest
        Get
            Return CType(DeviceControl, Truetest)
        End Get
        Set(ByVal value As Truetest)
            DeviceControl = value
        End Set
    End Property

    Protected Overrides Sub OnButtonUser1Click(ByVal e As System.EventArgs)
        'Cold Reset
        StopCurrentTest()
        EnableButtons(False)

        Dim err As Integer = bccmdSetColdReset(TestEngine.truetest_handle, 2000)
        If err = 1 Then
            ResetTests()
            Report(IReporter.ReportWindows.Bluetest, "Chip cold reset : success")

            EnableButtons(True)
        ElseIf err = 0 Then
            Report(IReporter.ReportWindows.Bluetest, "Chip cold reset : failed")

            EnableButtons(True)
        Else
            Report(IReporter.ReportWindows.Bluetest, "Invalid truetest handle. Attempting reconnection")
            ReConnect()
        End If

        MyBase.OnButtonUser1Click(e)
    End Sub

    Protected Overrides Sub OnButtonUser2Click(ByVal e As System.EventArgs)
        'Warm Reset
        StopCurrentTest()
        EnableButtons(False)

        Dim err As Integer = bccmdSetWarmReset(TestEngine.truetest_handle, 2000)
        If err = 1 Then
            ResetTests()
            Report(IReporter.ReportWindows.Bluetest, "Chip warm reset : success")

            EnableButtons(True)
        ElseIf err = 0 Then
            Report(IReporter.ReportWindows.Bluetest, "Chip warm reset : failed")

            EnableButtons(True)
        Else
            Report(IReporter.ReportWindows.Bluetest, "Invalid truetest handle. Attempting reconnection")
            ReConnect()
        End If

        MyBase.OnButtonUser2Click(e)
    End Sub

    Private Sub BlueTest3Control1_ConnectionSuccess(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.ConnectionSuccess
        If TestEngine.ChipFamily = Common.Transport.eChipFamily.HYDRA Then
            'For HYDRA no warm and cold reset
            ButtonUser1.Visible = False
            ButtonUser2.Visible = False
        End If
    End Sub

    Protected Overrides Function IsTestValid(ByVal theTest As TestBase) As Boolean
        Dim testValid As Boolean = theTest.GetExecuteValidity()

        If Not (testValid) OrElse Not theTest.GetType().IsSubclassOf(GetType(TestBase)) Then
            ' Only run checks for blueTest3 tests
            ' Or test parameters are invalid
            Return testValid
        End If

        If ((CType(theTest, Test).RequiresHq) And (Not TestEngine.hqSupported)) Then
            Return False
        End If

        Return testValid
    End Function

    Protected Overrides Function ReportTestValidity(ByVal theTest As TestBase) As Boolean
        Dim testValid As Boolean = theTest.GetExecuteValidity()

        If Not (testValid) OrElse Not theTest.GetType().IsSubclassOf(GetType(TestBase)) Then
            ' Only run checks for blueTest3 tests
            ' Or test parameters are invalid
            Return testValid
        End If

        If ((CType(theTest, Test).RequiresHq) And (Not TestEngine.hqSupported)) Then
            Report(IReporter.ReportWindows.Both, "Test disabled: Transport supporting HQ required")
            Return False
        End If

        Return testValid
    End Function

    Protected Overrides Function ConfigureDevice() As Boolean
        Dim chip As Integer = TestEngine.GetChipVersion()

        Return (chip = 1)
    End Function

    Protected Overrides Sub DefineTests()
        'Hydra doesn't follow BC4-style timing
        Dim PcmTimingHYDOrLaterBC4 As Boolean

        If TestEngine.ChipFamily = Common.Transport.eChipFamily.HYDRA Then
            PcmTimingHYDOrLaterBC4 = True
        ElseIf TestEngine.ChipFamily = Common.Transport.eChipFamily.BC04 Then
            PcmTimingHYDOrLaterBC4 = radiotestPcmTimingInIf(TestEngine.truetest_handle, &HFFFF, &HFFFF, &HFFFF) <> 2
        End If

        'Start Tests
        AddTest(New pauseTest())
        AddTest(New radioStatusTest())
        AddTest(New radioStatusFullTest())
        AddTest(NoTest)
        AddTest(New txStartTest())
        AddTest(New txData1Test())
        AddTest(New txData2Test())
        AddTest(New txData3Test())
        AddTest(New txData4Test())
        AddTest(NoTest)
        AddTest(New rxStart1Test())
        AddTest(New rxStart2Test())
        AddTest(New rxData1Test())
        AddTest(New rxData2Test())
        AddTest(New BER1Test())
        AddTest(New BER2Test())
        AddTest(NoTest)
        AddTest(New loopBackTest())
        AddTest(New BERLoopBackTest())
        AddTest(NoTest)
        AddTest(New cfgFreqTest())
        AddTest(New cfgFreqMsTest())
        AddTest(New cfgPktTest())
        AddTest(New cfgBERTest())
        AddTest(New cfgTxIfTest())
        If TestEngine.ChipFamily = Common.Transport.eChipFamily.BC04 Then AddTest(New cfgXTALFtrimTest())
        AddTest(New cfgUapLapTest())
        AddTest(New cfgIqTrimTest())
        AddTest(New cfgTxTrimTest())
        If TestEngine.ChipFamily = Common.Transport.eChipFamily.BC04 Then AddTest(New cfgLoLvlTest())
        If TestEngine.ChipFamily = Common.Transport.eChipFamily.BC04 Then AddTest(New cfgTxPaAttenTest())
        AddTest(New cfgHoppingSeqTest())
        AddTest(New cfgTxPowerTest())
        AddTest(NoTest)
        If TestEngine.ChipFamily = Common.Transport.eChipFamily.BC04 Then AddTest(New deepSleepTest())
        If TestEngine.ChipFamily = Common.Transport.eChipFamily.HYDRA Then
            AddTest(New pcmLBHydTest())
            AddTest(New pcmExtLBHydTest())
        ElseIf TestEngine.ChipFamily = Common.Transport.eChipFamily.BC04 And PcmTimingHYDOrLaterBC4 Then
            AddTest(New pcmLBIfTest())
            AddTest(New pcmExtLBIfTest())
        ElseIf TestEngine.ChipFamily = Common.Transport.eChipFamily.BC04 And Not PcmTimingHYDOrLaterBC4 Then
            AddTest(New pcmLBTest())
            AddTest(New pcmExtLBTest())
        End If
        If TestEngine.ChipFamily = Common.Transport.eChipFamily.BC04 Then AddTest(New stereoCodecLBTest())
        If TestEngine.ChipFamily = Common.Transport.eChipFamily.BC04 Then AddTest(New settleTest())
        If TestEngine.ChipFamily = Common.Transport.eChipFamily.HYDRA Then
            AddTest(New pcmToneHydTest())
        ElseIf TestEngine.ChipFamily = Common.Transport.eChipFamily.BC04 And PcmTimingHYDOrLaterBC4 Then
            AddTest(New pcmToneIfTest())
        ElseIf TestEngine.ChipFamily = Common.Transport.eChipFamily.BC04 And Not PcmTimingHYDOrLaterBC4 Then
            AddTest(New pcmToneTest())
        End If
        If TestEngine.ChipFamily = Common.Transport.eChipFamily.HYDRA Then AddTest(New pcmToneStereoHydTest()) Else If TestEngine.ChipFamily = Common.Transport.eChipFamily.BC04 Then AddTest(New pcmToneStereoTest())
        If TestEngine.ChipFamily = Common.Transport.eChipFamily.BC04 Then
            If PcmTimingHYDOrLaterBC4 Then
                AddTest(New pcmTimingInIfTest())
            Else
                AddTest(New pcmTimingInTest())
            End If
            AddTest(New ctsRtsLBTest())
        End If
        AddTest(New enableDUTModeTest())
        AddTest(NoTest)
        AddTest(New bleRadioTxTest())
        AddTest(New bleRadioRxTest())
        AddTest(New bleRadioEndTest())
        AddTest(NoTest)
        If PIOTest.SupportExtended Then
            AddTest(New setPIOTest32())
            AddTest(New readPIOTest32())
        Else
            AddTest(New setPIOTest16())
            AddTest(New readPIOTest16())
        End If
        AddTest(New provokeFaultTest())
        AddTest(New readChipVersionTest())
        AddTest(NoTest)
        If TestEngine.ChipFamily = Common.Transport.eChipFamily.BC04 Then AddTest(New setXtalOffsetTest()) : AddTest(New getFreqOffsetTest())
        If TestEngine.ChipFamily = Common.Transport.eChipFamily.HYDRA Then AddTest(New setHcFreqTrimTest())
        AddTest(NoTest)

    End Sub

    Protected Overrides Function OnSetTestParameters(ByVal theTest As TestBase) As Boolean
        Dim bParameterSet As Boolean
        Dim params As List(Of TestParameter) = theTest.Parameters

        Select Case theTest.ID

            Case Test.TestIDs.RADIOTEST_RXSTART1, Test.TestIDs.RADIOTEST_RXSTART2

                ArgumentEdit0.TestParameter = params(0)
                ArgumentEdit1.TestParameter = params(1)
                ArgumentEdit2.TestParameter = params(2)

                If String.Compare(TestEngine.ChipName, "BC5", True) = 0 Then
                    ArgumentEdit3.TestParameter = params(3)
                    ArgumentEdit4.TestParameter = params(4)
                End If

                bParameterSet = True

            Case Else

        End Select

        Return bParameterSet
    End Function

    Protected Overrides Sub PerformTest(ByVal theTest As TestBase)
        Try
            Dim result As Integer
            Dim reportText As String = ""
            result = theTest.RunTest(reportText)
            If Not (String.IsNullOrEmpty(reportText)) Then
                If result = 1 Then
                    Report(IReporter.ReportWindows.Both, String.Format(reportText, "successful"))
                Else
                    Report(IReporter.ReportWindows.Both, String.Format(reportText, "failed"))
                End If
            End If

            If (result = 1) Then
                'Does this test support continuous testing
                Dim PeriodMS As Integer = theTest.GetContinuousTestPeriod()

                If Not (PeriodMS = 0) Then
                    ContinuousTest = theTest
                End If
            End If
        Catch ex As OverflowException
            Report(IReporter.ReportWindows.Both, "Overflow during parameter conversion. Correct the parameter value(s).")
        Catch ex As Exception
            Report(IReporter.ReportWindows.Both, "Exception thrown by test: " & ex.Message)
        End Try
    End Sub

    Protected Overrides Function PerformContinuousTest(ByVal theTest As TestBase) As Integer
        Return theTest.PerformContinuousTest()
    End Function

End Class
