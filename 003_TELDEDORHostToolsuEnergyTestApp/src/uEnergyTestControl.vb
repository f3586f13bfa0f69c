' Windows Forms test panel for a uEnergy chip, built on TestControlBase and using a UetEngine as
' its device control. It picks its test list from the engine's UseUci setting, runs each test and
' reports the outcome codes, and handles continuous tests. Two user buttons do a cold reset and a
' reconnect. After a successful connection it may open a tester interface. Shared tester events
' then set a running flag, which disables the tests and Cold Reset and makes Reconnect ask for
' confirmation. IsDllValid checks the native library by asking it for version info.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports TELDEDOR.HostTools.Common.TestControl

Public Class uEnergyTestControl
  Inherits TestControlBase

#Region "Local members"
  ''' <summary>
  ''' True between LeTestStarting and LeTestStopping; OnButtonUser2Click reads it to decide whether
  ''' to warn before reconnecting.
  ''' </summary>
  Private mTesterIfTestsRunning As Boolean = False
  ''' <summary>
  ''' Set in the ConnectionSuccess handler only when the transport enables the tester interface, and
  ''' Nothing until then, so DoReconnect checks it before closing.
  ''' </summary>
  Private mTesterIf As UetTesterInterface = Nothing
#End Region

#Region "uEnergyTestControl constructor"
  ' Class constructor.
  Public Sub New()
    ' This call is required by the Windows Form Designer.
    InitializeComponent()

    ' Add any initialization after the InitializeComponent() call.
    TestEngine = New UetEngine(Me)

    ButtonUser1.Text = "Cold Reset"
    ButtonUser2.Text = "Reconnect"

    Option1.Text = "Standard"
    Option2.Text = "PER"
    Option2.Enabled = False

    ' The handlers are attached to shared events on the type, not to an instance, so they work
    ' before mTesterIf exists.
    AddHandler UetTesterInterface.LeTestStarting, AddressOf testerIf_LeTestStarting
    AddHandler UetTesterInterface.LeTestStopping, AddressOf testerIf_LeTestStopping
    AddHandler UetTesterInterface.ReconnectRequested, AddressOf testerIf_ReconnectRequested

  End Sub
#End Region

#Region "Public properties"
  Public Property TestEngine() As UetEngine
    Get
      ' The engine is kept in the base class's DeviceControl slot, and this cast expects a
      ' UetEngine to be stored there.
      Return CType(DeviceControl, UetEngine)
    End Get
    Set(ByVal value As UetEngine)
      DeviceControl = value
    End Set
  End Property

  <Browsable(False), EditorBrowsable(EditorBrowsableState.Never), _
  DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
  Public Overloads Property Transport() As ConnectionSettings

    Get
      Return CType(MyBase.Transport, ConnectionSettings)
    End Get

    Set(ByVal value As ConnectionSettings)
      ' The engine and the base class are given the same settings object, so both work from one
      ' configuration.
      TestEngine.Transport = value
      MyBase.Transport = value
    End Set
  End Property

  Public ReadOnly Property TesterIf() As UetTesterInterface
    Get
      Return Me.mTesterIf
    End Get
  End Property
#End Region

#Region "Public methods"
  ' Process click event on User Button 1 (Cold Reset).
  Protected Overrides Sub OnButtonUser1Click(ByVal e As EventArgs)

    ' The current test is stopped and the buttons disabled first. They are re-enabled only if
    ' ColdReset returns 0. After a failure, only Reconnect stays usable, because EnableButtons
    ' always re-enables ButtonUser2.
    StopCurrentTest()
    EnableButtons(False)

    Dim rc As Integer = TestEngine.ColdReset()
    If (rc = 0) Then
      ResetTests()
      Report(IReporter.ReportWindows.Debug, "Chip cold reset: Success")
      EnableButtons(True)
    Else
      Report(IReporter.ReportWindows.Debug, "Chip cold reset: Failed")
    End If

    MyBase.OnButtonUser1Click(e)
  End Sub

  Protected Overrides Sub OnButtonUser2Click(ByVal e As EventArgs)
    Dim reconnectAccepted As Boolean = True

    ' Confirmation is asked only while tester-driven tests run. Any answer but Yes skips both the
    ' reconnect and the base handler.
    If Me.mTesterIfTestsRunning Then
      Dim result As DialogResult = MessageBox.Show("Tester driven tests are in progress. " + _
                                                   "Reconnecting will cause them to terminate, " + _
                                                   "and may cause the test equipment to report errors." + ControlChars.NewLine + _
                                                   " Continue?", "Warning", _
                                                   MessageBoxButtons.YesNo, _
                                                   MessageBoxIcon.Warning)
      If result <> DialogResult.Yes Then
        reconnectAccepted = False
      End If

    End If

    If reconnectAccepted Then
      DoReconnect()
      MyBase.OnButtonUser2Click(e)
    End If
  End Sub

  ''' <summary>
  ''' The tester now drives the chip, so any interactive test is stopped, and the tests and Cold
  ''' Reset are locked until LeTestStopping.
  ''' </summary>
  Private Sub testerIf_LeTestStarting(ByVal sender As Object, ByVal e As EventArgs)
    StopCurrentTest()
    Me.mTesterIfTestsRunning = True
    Me.EnableTests(False)
    EnableControl(ButtonUser1, False)
  End Sub

  Private Sub testerIf_LeTestStopping(ByVal sender As Object, ByVal e As EventArgs)
    Me.mTesterIfTestsRunning = False
    Me.EnableTests(True)
    EnableControl(ButtonUser1, True)
  End Sub

  Private Sub testerIf_ReconnectRequested(ByVal sender As Object, ByVal e As EventArgs)
    DoReconnect()
  End Sub

  Private Shadows Sub uEnergyTestControl1_ConnectionSuccess(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.ConnectionSuccess
    ' The protocol picks the interface class: TWO_WIRE gives UetTesterInterfaceTwoWire and any
    ' other value gives the HCI one. Either is opened on the configured port and baud.
    If (Transport.TesterIfEnabled) Then
      Report(IReporter.ReportWindows.Control, "*** TESTER INTERFACE ENABLED ***")
      If Transport.TesterIfProtocol = UetTesterInterface.UartProtocol.TWO_WIRE Then
        Me.mTesterIf = New UetTesterInterfaceTwoWire(Me, TestEngine)
      Else
        Me.mTesterIf = New UetTesterInterfaceHci(Me, TestEngine)
      End If
      Me.mTesterIf.Open(Transport.TesterIfPort, Transport.TesterIfBaud)
    End If
  End Sub

  ''' <summary>
  ''' Returns True only when uEnergyTest.dll exists in the working directory and the version query
  ''' returns 0. In every other case errorMessage explains why, and response stays False, including
  ''' when an exception is thrown. On success errorMessage is left unchanged.
  ''' </summary>
  Public Shared Function IsDllValid(ByRef errorMessage As String) As Boolean

    Dim response As Boolean

    If System.IO.File.Exists("uEnergyTest.dll") Then
      Try
        Dim rc As Integer
        Dim build As UInt16
        Dim dontCare As UInt16
        Dim chip As UInt16
        Dim patch As UInt16
        ' The version numbers are discarded; the call only proves that the library loads and
        ' answers.
        rc = uEnergyTest.uetGetVersionInfo(chip, dontCare, patch, build)
        response = (rc = 0)
        If Not response Then
          errorMessage = String.Format("Unexpected response from '{0}'", "uEnergyTest.dll")
        End If
      Catch ex As Exception
        errorMessage = ex.Message
      End Try

    Else
      errorMessage = String.Format("File '{0}' not found.", "uEnergyTest.dll")
    End If

    Return response
  End Function
#End Region

#Region "Overriden methods"
  ''' <summary>
  ''' Validity is left to the test itself.
  ''' </summary>
  Protected Overrides Function IsTestValid(ByVal theTest As TestBase) As Boolean
    Return theTest.GetExecuteValidity()
  End Function

  Protected Overrides Function ReportTestValidity(ByVal theTest As TestBase) As Boolean
    Return theTest.GetExecuteValidity()
  End Function

  Protected Overrides Function ConfigureDevice() As Boolean
    Dim result As Integer
    Try
      ' On the UCI path, configuring only shows the firmware version. Otherwise the user edits the
      ' settings and firmware is loaded.
      If TestEngine.UseUci Then
        result = TestEngine.ShowFwVersionInfo()
      Else
        ' First make a copy of the settings. If the user clicks cancel, then we will throw away the new values;
        ' only if he clicks OK will we keep them.
        Dim newSettings As ConnectionSettings = Transport

        ' Static, so the dialog is built only on the first call, from the settings current then,
        ' and the same object is reused afterwards.
        Static testFwSettings As PTestFwConnectionSettings = New PTestFwConnectionSettings(newSettings)

        If (testFwSettings.ShowDialog() <> System.Windows.Forms.DialogResult.OK) Then
          result = -1
        Else
          ' Set the newly created settings.
          TestEngine.Transport = testFwSettings
          ' The accepted dialog object becomes the engine's transport before the firmware load,
          ' which returns 0 on success.
          result = TestEngine.LoadPtFirmware(False)
        End If
      End If
    Catch ex As GetChipVersionError
      ' Only a chip-version failure is turned into -1; other exceptions leave the method.
      result = -1
    End Try

    ' The result code is turned into a Boolean: only 0 counts as configured.
    Return result = 0
  End Function

  ''' <summary>
  ''' The test and the connection timer are stopped before the engine and tester interface are
  ''' closed. The timer restarts only if the user accepts the settings dialog; Cancel leaves the
  ''' panel disconnected with a reset UI.
  ''' </summary>
  Private Sub DoReconnect()
    StopCurrentTest()
    StopConnectionTimer()

    TestEngine.Close()
    If mTesterIf IsNot Nothing Then
      mTesterIf.Close()
    End If
    ResetUI()

    If Transport.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
      StartConnectionTimer()
    End If
  End Sub

  ''' <summary>
  ''' UseUci picks the variants. With UCI the list has XtalOffsetCalc, SetPio64Test/GetPio64Test,
  ''' SetLedTestSingle and UartLbConfigurableTest, and no SetAioTest. Without it the list has
  ''' XtalTrimTest, SetPioTest/GetPioTest, SetAioTest, SetLedTestMultiple and UartLbTest.
  ''' TestBase.NoTest is added between groups.
  ''' </summary>
  Protected Overrides Sub DefineTests()
    AddTest(New CarrierWaveTest())
    If Me.TestEngine.UseUci Then
      AddTest(New XtalOffsetCalc())
    Else
      AddTest(New XtalTrimTest())
    End If
    AddTest(New RadioStopTest())
    AddTest(New SetTxPowerLevelTest())
    AddTest(New TransmitPktTest())
    AddTest(New ReceiveTest())

    AddTest(TestBase.NoTest)

    If Me.TestEngine.UseUci Then
      AddTest(New SetPio64Test())
      AddTest(New GetPio64Test())
    Else
      AddTest(New SetPioTest())
      AddTest(New GetPioTest())
    End If

    If Not Me.TestEngine.UseUci Then
      AddTest(New SetAioTest())
    End If
    AddTest(New GetAioTest())

    If Me.TestEngine.UseUci Then
      AddTest(New SetLedTestSingle())
    Else
      AddTest(New SetLedTestMultiple())
    End If

    AddTest(TestBase.NoTest)

    If Me.TestEngine.UseUci Then
      AddTest(New UartLbConfigurableTest())
    Else
      AddTest(New UartLbTest())
    End If
  End Sub


  ''' <summary>
  ''' RunTest codes: 0 is success, 1 is success with a warning, and anything else is failure.
  ''' message is a format string whose {0} gets "successful" or "failed". For example, result 1
  ''' reports "successful" plus a tab-indented Warning line. Nothing is reported when message is
  ''' empty.
  ''' </summary>
  Protected Overrides Sub PerformTest(ByVal theTest As TestBase)
    Try
      Dim result As Integer
      Dim message As String = ""
      Dim publicMessage As String = ""

      result = theTest.RunTest(message, publicMessage)

      If Not String.IsNullOrEmpty(message) Then
        If result = 0 Or result = 1 Then
          Report(IReporter.ReportWindows.Control, String.Format(message, "successful"))
          If result = 1 Then
            Report(IReporter.ReportWindows.Control, String.Format("{0}Warning: {1}", vbTab, publicMessage))
          End If
        Else
          Report(IReporter.ReportWindows.Control, String.Format(message, "failed"))
          Report(IReporter.ReportWindows.Control, String.Format("{0}Error: {1}", vbTab, publicMessage))
        End If
      End If

      ' Only a clean 0 with a nonzero period starts continuous running; a warning result of 1 does
      ' not.
      If (result = 0) Then
        Dim period As Integer = theTest.GetContinuousTestPeriod()
        If (period <> 0) Then
          ContinuousTest = theTest
        End If
      End If
    Catch ex As OverflowException
      ' Parameter conversion overflows get their own hint; every other exception is reported with
      ' its message instead of escaping.
      Report(IReporter.ReportWindows.Control, "Overflow during parameter conversion. Correct the parameter value(s).")
    Catch ex As Exception
      Report(IReporter.ReportWindows.Control, "Exception thrown by test: " & ex.Message)
    End Try

  End Sub

  ''' <summary>
  ''' Returns -1 without acting when the test is not derived from ContinuousTest or its continuous
  ''' mode is off. For nonzero codes the text comes from the library's last error for this
  ''' connection handle.
  ''' </summary>
  Protected Overrides Function PerformContinuousTest(ByVal theTest As TestBase) As Integer
    Dim rc As Integer = -1

    ' Carry out the test action only if the test is of ContinuousTest type and is enabled
    If theTest.GetType().IsSubclassOf(GetType(ContinuousTest)) AndAlso CType(theTest, ContinuousTest).IsContinuousEnabled() Then

      ' Perform the test action
      rc = theTest.PerformContinuousTest()

      ' Check returned value and report result
      If rc <> 0 Then
        ' Get the error message
        Dim msg As String = Marshal.PtrToStringAnsi(uEnergyTest.uetGetLastError(TestEngine.ConnHandle))
        ' As in PerformTest, 1 is a warning and any other nonzero code is an error.
        If (rc = 1) Then
          Report(IReporter.ReportWindows.Control, String.Format("{0}Warning: {1}", vbTab, msg))
        Else
          Report(IReporter.ReportWindows.Control, String.Format("{0}Error: {1}", vbTab, msg))
        End If
      End If
    End If

    Return rc
  End Function

  ''' <summary>
  ''' Reconnect is forced on whatever enable is, so the user can always recover a connection.
  ''' </summary>
  Protected Overrides Sub EnableButtons(ByVal enable As Boolean)
    MyBase.EnableButtons(enable)
    EnableControl(ButtonUser2, True)
  End Sub
#End Region

End Class
