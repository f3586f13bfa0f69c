' Provides a base for tester links over a serial port. Bytes from the tester are appended to
' mCommandBuffer under a lock, and a subclass's ProcessCommand decodes them, calling the protected
' Dut methods that drive radio tests through native uEnergyTest calls and TesterWrite to answer.
' The device handle is copied from the UetEngine at construction and refreshed after a reset.
' mTestStatus records whether an RX or TX test is running, so the end command knows whether to
' fetch RX results. Any serial or device error latches mCommsError, which stops further command
' handling, and offers a reconnect through a shared event.
Option Strict On
Option Explicit On

Imports System.IO.Ports
Imports TELDEDOR.HostTools.Common.TestControl


Public MustInherit Class UetTesterInterface
    Private ReadOnly mReporter As IReporter = Nothing
    ''' <summary>
    ''' Bytes received but not yet consumed, which subclasses parse in ProcessCommand. All access is
    ''' guarded by locking on this list.
    ''' </summary>
    Protected mCommandBuffer As New List(Of Byte)
    Private WithEvents mSerialPort As SerialPort = New SerialPort
    Private ReadOnly mUetEngine As UetEngine = Nothing
    ''' <summary>
    ''' Copied from the engine in the constructor. DutReset refreshes it because a cold reset can
    ''' reopen the connection.
    ''' </summary>
    Private mConnHandle As IntPtr = IntPtr.Zero
    Private mTestStatus As TestStatus = TestStatus.IDLE
    Private mCommsError As Boolean = False

    Public Enum UartProtocol
        HCI = 0
        TWO_WIRE
    End Enum

    Public Shared ReadOnly mBaudRates() As UInt32 = {115200, 57600, 38400, 19200, 14400, 9600, 4800, 2400, 1200}
    Public Shared ReadOnly Property BaudRates() As UInt32()
        Get
            Return mBaudRates
        End Get
    End Property

    Public Enum TestStatus
        IDLE = 0
        TESTING_RX
        TESTING_TX
    End Enum

    Public ReadOnly Property Status() As TestStatus
        Get
            Return mTestStatus
        End Get
    End Property

    ''' <summary>
    ''' These events are Shared, so a handler added once receives them from every instance, with the
    ''' raising instance as sender.
    ''' </summary>
    Public Shared Event LeTestStarting As EventHandler
    Protected Overridable Sub OnLeTestStarting()
        RaiseEvent LeTestStarting(Me, New System.EventArgs)
    End Sub

    Public Shared Event LeTestStopping As EventHandler
    Protected Overridable Sub OnLeTestStopping()
        RaiseEvent LeTestStopping(Me, New System.EventArgs)
    End Sub

    Public Shared Event ReconnectRequested As EventHandler
    Protected Overridable Sub OnReconnectRequested()
        RaiseEvent ReconnectRequested(Me, New System.EventArgs)
    End Sub


    Private Sub DataReceivedHandler(ByVal sender As Object, ByVal e As System.IO.Ports.SerialDataReceivedEventArgs) Handles mSerialPort.DataReceived
        ' Once a comms error is flagged, incoming bytes are left unread and no commands run.
        ' mCommsError is only ever set, never cleared, in this class.
        ' The buffer is locked, as Open drains it on another thread.
        If Not CommsError() Then
            SyncLock mCommandBuffer
                TesterReadBytes()
                ProcessCommand()
            End SyncLock
        End If
    End Sub
    ''' <summary>
    ''' Runs with mCommandBuffer locked, after new bytes have been appended. It is called from the
    ''' serial port's receive event, which SerialPort raises on a secondary thread.
    ''' </summary>
    Protected MustOverride Sub ProcessCommand()


    Protected Sub New(ByVal aReporter As IReporter, ByVal aUetEngine As UetEngine)
        mReporter = aReporter
        mUetEngine = aUetEngine
        ' Copies the engine's current handle, which is IntPtr.Zero if the engine is not yet
        ' connected.
        mConnHandle = aUetEngine.ConnHandle
    End Sub

    Public Sub Open(ByVal aPort As String, ByVal aBaudRate As UInt32)
        ' An open port's name can't be changed, so a reopen closes it first.
        Me.Close()
        mSerialPort.PortName = aPort
        mSerialPort.BaudRate = CInt(aBaudRate)
        mSerialPort.Handshake = Handshake.None
        mSerialPort.Parity = Parity.None
        mSerialPort.StopBits = StopBits.One
        mSerialPort.DataBits = 8
        Try
            mSerialPort.Open()
            ' Bytes waiting when the port opens are read and discarded, so ProcessCommand starts
            ' from an empty buffer.
            SyncLock mCommandBuffer
                TesterReadBytes()
                mCommandBuffer.Clear()
            End SyncLock
            Dim lProto As String
            ' This is an exact type check: only UetTesterInterfaceTwoWire itself is labelled
            ' TWO_WIRE, and every other subclass is labelled HCI.
            If Me.GetType() Is GetType(UetTesterInterfaceTwoWire) Then
                lProto = UetTesterInterface.UartProtocol.TWO_WIRE.ToString
            Else ' HCI
                lProto = UetTesterInterface.UartProtocol.HCI.ToString
            End If
            Report(String.Format("Tester connection opened: {0}, {1}, {2}", aPort, aBaudRate.ToString, lProto))
        Catch ex As Exception
            ' A failed open latches the comms error, so this instance ignores tester data from
            ' then on.
            TesterCommsError("Failed to open tester connection: " & ex.Message)
        End Try
    End Sub

    Public Sub Close()
        If mSerialPort.IsOpen Then
            mSerialPort.Close()
            Me.Report("Closed tester connection")
        End If
    End Sub

    ''' <summary>
    ''' Cold-resets the device and returns the engine's result, where 0 or 1 counts as success.
    ''' </summary>
    Protected Function DutReset() As Integer
        Me.Report("TESTER: Reset command received")
        Me.OnLeTestStarting()
        UpdateState(TestStatus.IDLE)
        Dim res As Integer = CheckUetRes(mUetEngine.ColdReset(), "Cold Reset")
        ' mConnHandle may have changed after a reset
        If res = 0 Or res = 1 Then
            mConnHandle = mUetEngine.ConnHandle
        End If
        Return res
    End Function

    Protected Function DutLert(ByVal aChannel As Byte) As Integer
        Me.Report(String.Format("TESTER: LERT command received (Channel {0})", aChannel))
        Me.OnLeTestStarting()
        ' The channel is passed straight to the native RX start. The state becomes TESTING_RX only
        ' on success, so a later LETE knows to fetch RX results.
        Dim res As Integer = CheckUetRes(uEnergyTest.uetRadRxStart(mConnHandle, aChannel), Test.RX_TEST_NAME)
        If res = 0 Or res = 1 Then
            UpdateState(TestStatus.TESTING_RX)
        End If
        Return res
    End Function

    Protected Function DutLett(ByVal aChannel As Byte, ByVal aLength As Byte, ByVal aPayloadType As Byte) As Integer
        Me.Report(String.Format("TESTER: LETT command received (Channel {0}, Length {1}, Payload Type {2})", _
                                aChannel, aLength, aPayloadType))
        Me.OnLeTestStarting()
        ' The last native argument is always 0.
        Dim res As Integer = CheckUetRes(uEnergyTest.uetRadTxStart(mConnHandle, aChannel, aLength, aPayloadType, 0), Test.PKT_TX_TEST_NAME)
        If res = 0 Or res = 1 Then
            UpdateState(TestStatus.TESTING_TX)
        End If
        Return res
    End Function

    ''' <summary>
    ''' Ends whatever test is running. Only in RX mode are results fetched into aNumPackets; the
    ''' average RSSI and CRC-error count are read, but only the packet count is reported. The radio
    ''' stop is also attempted when idle or in TX. If the RX result fetch fails, the stop is
    ''' skipped, the state is left unchanged and the failing code is returned.
    ''' </summary>
    Protected Function DutLete(ByRef aNumPackets As UInt16) As Integer
        Me.Report("TESTER: LETE command received")
        Me.OnLeTestStopping()

        Dim res As Integer = 0
        If mTestStatus = TestStatus.TESTING_RX Then
            Dim avgRssi As Short
            Dim numErrCrcPkts As Integer

            ' Get results first
            res = CheckUetRes(uEnergyTest.uetRadRxGetResults(mConnHandle, aNumPackets, avgRssi, numErrCrcPkts), "Get Rx Results")
            If res = 0 Or res = 1 Then
                Me.Report(String.Format("Packets received = {0}", aNumPackets))
            End If
        End If

        ' Stop the RX
        If res = 0 Or res = 1 Then
            res = CheckUetRes(uEnergyTest.uetRadStop(mConnHandle), Test.RAD_STOP_TEST_NAME)
            If res = 0 Or res = 1 Then
                UpdateState(TestStatus.IDLE)
            End If
        End If

        Return res
    End Function

    ''' <summary>
    ''' Logs an operation's outcome and returns the code unchanged. 0 and 1 are logged as
    ''' successful; the last-error text is read for any nonzero code but shown only for failures.
    ''' </summary>
    Private Function CheckUetRes(ByVal aResult As Integer, ByVal aName As String) As Integer
        Dim error_str As String = ""
        If aResult <> 0 Then
            error_str = Runtime.InteropServices.Marshal.PtrToStringAnsi(uEnergyTest.uetGetLastError(mConnHandle))
        End If
        If aResult = 0 Or aResult = 1 Then
            Report(String.Format("{0} successful", aName))
        Else
            Report(String.Format("{0} failed", aName))
            Report(String.Format("{0}Error: {1}", ControlChars.Tab, error_str))
        End If
        Return aResult
    End Function

    ''' <summary>
    ''' A device result other than 0 and 1, which CheckUetRes logs as successful, is a failure.
    ''' </summary>
    Protected Shared Function DutFailed(ByVal aResult As Integer) As Boolean
        Return aResult <> 0 AndAlso aResult <> 1
    End Function

    Private Sub UpdateState(ByVal aTestStatus As TestStatus)
        mTestStatus = aTestStatus
    End Sub

    Private Sub TesterReadBytes()
        ' Reads only what is already buffered, so a tester command may arrive over several calls.
        ' Callers hold the buffer lock.
        Dim lBytesToRead As Integer = CInt(mSerialPort.BytesToRead)

        If lBytesToRead > 0 Then
            Dim lData(lBytesToRead - 1) As Byte
            Try
                ' Read can return fewer bytes than requested, so only lBytesRead entries are
                ' appended.
                Dim lBytesRead As Integer = mSerialPort.Read(lData, 0, lBytesToRead)
                For count As Integer = 0 To lBytesRead - 1
                    mCommandBuffer.Add(lData(count))
                Next
            Catch ex As Exception
                TesterCommsError("Error reading from tester: " & ex.Message)
            End Try
        End If
    End Sub

    Protected Sub TesterWrite(ByVal aData() As Byte)
        Try
            mSerialPort.Write(aData, 0, aData.Length)
        Catch ex As Exception
            TesterCommsError("Error writing to tester: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on whichever thread hit the error and blocks it on a modal box until the user answers.
    ''' Yes raises ReconnectRequested and No only logs; either way mCommsError stays set on this
    ''' instance.
    ''' </summary>
    Private Sub SetCommsError(ByVal aErrorType As String)
        mCommsError = True
        Me.OnLeTestStopping()
        Dim lStr As String = aErrorType & " error (see log for details). Subsequent tester commands will be ignored." & vbNewLine & _
         "Reconnect now?"
        Dim result As DialogResult = MessageBox.Show(lStr, "Error", MessageBoxButtons.YesNo, MessageBoxIcon.Error)
        If result = Windows.Forms.DialogResult.Yes Then
            Me.OnReconnectRequested()
        Else
            Me.Report("TESTER COMMUNICATIONS DISABLED")
        End If
    End Sub

    Protected Function CommsError() As Boolean
        Return mCommsError
    End Function

    Protected Sub TesterCommsError(ByVal aDescription As String)
        Me.Report(aDescription)
        Me.SetCommsError("Tester communications")
    End Sub
    Protected Sub DutError()
        Me.SetCommsError("Device")
    End Sub

    ''' <summary>
    ''' Formats bytes as two-digit uppercase hex separated by spaces, so {&amp;H1, &amp;H1E} gives
    ''' "01 1E", and an empty array gives an empty string.
    ''' </summary>
    Protected Function BytesAsHexString(ByVal aBytes() As Byte) As String
        Dim lSB As New Text.StringBuilder
        For lCount As Integer = 0 To (aBytes.Length - 1)
            If lCount <> 0 Then
                lSB.Append(" "c)
            End If
            lSB.AppendFormat("{0:X2}", aBytes(lCount))
        Next
        Return lSB.ToString
    End Function

    ''' <summary>
    ''' Shows everything currently held in mCommandBuffer, not only the latest bytes read.
    ''' </summary>
    Protected Sub ReportDataReceived()
        Report(String.Format("Received from tester: {0}", BytesAsHexString(mCommandBuffer.ToArray)))
    End Sub

    Protected Sub ReportDataSent(ByVal aBytes() As Byte)
        Report(String.Format("Sent to tester: {0}", BytesAsHexString(aBytes)))
    End Sub

    Protected Sub Report(ByVal aMessage As String)
        mReporter.Report(IReporter.ReportWindows.Tester, aMessage)
    End Sub
End Class
