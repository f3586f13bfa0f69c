#Region "Includes"
Imports TELDEDOR.HostTools.Common.TestControl
#End Region

''' <summary>
''' This class interfaces to the tester in a bespoke way using the HCI defined by the Bluetooth
''' 4.0 specification. It implements a subset of the HCI commands:
'''
''' Reset
''' LE Transmitter Test
''' LE Receiver Test
''' LE Test End
''' 
''' </summary>
''' <remarks></remarks>
Public Class UetTesterInterfaceHci
    Inherits UetTesterInterface

    'minimum number of command bytes needed to tell the command header and the length 
    'of the parameters for the command
    Private Const HCI_MIN_COMMAND_LENGTH As Integer = 4

    'HCI command and event packet types
    Private Const HCI_CMD_PACKET_TYPE As Byte = &H1
    Private Const HCI_EVENT_PACKET_TYPE As Byte = &H4
    Private Const HCI_CMD_COMPLETE_EVENT_CODE As Byte = &HE
    Private Const HCI_EVENT_PARAM_LEN_INDEX As Integer = 2

    'opcode groups
    Private Const HCI_CONTROL_OGF As Byte = &H3
    Private Const HCI_LE_CONTROLER_OGF As Byte = &H8

    'opcode commands
    Private Const HCI_OCF_RESET As UShort = &H3
    Private Const HCI_OCF_LERT As UShort = &H1D
    Private Const HCI_OCF_LETT As UShort = &H1E
    Private Const HCI_OCF_LETE As UShort = &H1F

    'return status values
    Private Const HCI_CMD_SUCCESS As Byte = &H0
    Private Const HCI_CMD_ERROR_UNKNOWN_CMD As Byte = &H1
    Private Const HCI_CMD_ERROR_UNSPECIFIED As Byte = &H1F


    Public Sub New(ByVal aReporter As IReporter, _
                   ByVal aUetEngine As UetEngine)

        'call parent constructor
        MyBase.New(aReporter, aUetEngine)

    End Sub

    Protected Overrides Sub ProcessCommand()

        If (mCommandBuffer.Count > 0) Then

            'determine whether we're receiving a command or an event
            Dim eventOrCmd As Byte = mCommandBuffer(0)
            If (eventOrCmd = HCI_CMD_PACKET_TYPE) Then

                'wait for enough bytes to tell us the length of the rest of the packet
                If (mCommandBuffer.Count >= HCI_MIN_COMMAND_LENGTH) Then

                    'determine whether we've received all the parameters
                    Dim numParams As Byte = mCommandBuffer(3)
                    ' A packet is the 4 header bytes plus numParams, so numParams 3 needs 7
                    ' bytes; until then the bytes stay buffered for a later call.
                    If (mCommandBuffer.Count >= (numParams + HCI_MIN_COMMAND_LENGTH)) Then

                        'received the full command so process it
                        ProcessHciCommand()
                        ' Cleared only after processing, because the reply header copies the
                        ' opcode from bytes 1 and 2 of this buffer.
                        mCommandBuffer.Clear()

                    End If

                End If

            Else

                'received unexpected data
                ReportDataReceived()
                ' Any first byte other than the command packet type is rejected, so events
                ' sent by the tester are not accepted.
                TesterCommsError("Unexpected data received from tester")

            End If

        End If

    End Sub

    ''' <summary>
    ''' The header is packet type, event code, a length placeholder, one allowed command packet
    ''' and the opcode echoed as received. It must be built before the command buffer is
    ''' cleared.
    ''' </summary>
    Private Function BuildCmdCompleteEventHdr() As List(Of Byte)

        'build header byte array
        Dim returnEvent As New List(Of Byte)
        returnEvent.Add(HCI_EVENT_PACKET_TYPE)
        returnEvent.Add(HCI_CMD_COMPLETE_EVENT_CODE)
        returnEvent.Add(0) 'index where length of parameters will be written later
        returnEvent.Add(1) 'single command complete event at a time supported

        'add command code bytes
        returnEvent.Add(mCommandBuffer(1))
        returnEvent.Add(mCommandBuffer(2))

        'return byte array to caller
        Return returnEvent

    End Function

    Private Sub SendCmdCompleteEvent(ByVal aStatus As Byte)

        'build command complete event for status condition only
        'add status value byte
        Dim returnEvent As List(Of Byte) = BuildCmdCompleteEventHdr()
        returnEvent.Add(aStatus)

        'add parameter length byte
        returnEvent(HCI_EVENT_PARAM_LEN_INDEX) = CByte(returnEvent.Count - 3)
        TesterWrite(returnEvent.ToArray)

    End Sub

    Private Sub SendLeTeCmdCompleteEvent(ByVal aStatus As Byte, _
                                         ByVal aRxPackets As UShort)

        'build command complete event for LETE command response
        'add status value byte
        Dim returnEvent As List(Of Byte) = BuildCmdCompleteEventHdr()
        returnEvent.Add(aStatus)

        'add LETE payload, starting with LSB
        returnEvent.Add(CByte(aRxPackets And &HFF))
        returnEvent.Add(CByte((aRxPackets And &HFF00) >> 8))

        'add parameter length byte
        returnEvent(HCI_EVENT_PARAM_LEN_INDEX) = CByte(returnEvent.Count - 3)
        TesterWrite(returnEvent.ToArray)

    End Sub

    Private Sub ProcessHciCommand()

        'parse 16 bit command opcode
        'format is 6 bit OGF, 10 bit OCF
        Dim Ocf As UShort = CUShort(((mCommandBuffer(2) And &H3) << 8) + mCommandBuffer(1))
        ' OGF is the top 6 bits of the high opcode byte; a high byte of 0x20 gives OGF 8, the
        ' LE group, and 0x0C gives 3.
        Dim Ogf As Byte = (mCommandBuffer(2) And &HFC) >> 2
        Dim status As Byte = HCI_CMD_SUCCESS
        Dim receivedPackets As UShort

        'is this a HCI_CONTROL_OGF reset command?
        If (Ogf = HCI_CONTROL_OGF) AndAlso (Ocf = HCI_OCF_RESET) Then

            'perform the reset
            If DutFailed(DutReset()) Then
                ' Every failed result from the DUT maps to the single unspecified-error
                ' status.
                status = HCI_CMD_ERROR_UNSPECIFIED
            End If

            'send command complete event in reply
            SendCmdCompleteEvent(status)

        ElseIf (Ogf = HCI_LE_CONTROLER_OGF) Then

            'determine which LE command code is being run
            Select Case Ocf
                Case HCI_OCF_LERT

                    'set up DUT to run in receive tests
                    If DutFailed(DutLert(mCommandBuffer(mCommandBuffer.Count - 1))) Then
                        status = HCI_CMD_ERROR_UNSPECIFIED
                    End If

                    'send command complete event in reply
                    SendCmdCompleteEvent(status)

                Case HCI_OCF_LETT

                    'perform tx test
                    If DutFailed(DutLett(mCommandBuffer(mCommandBuffer.Count - 3), _
                                mCommandBuffer(mCommandBuffer.Count - 2), _
                                mCommandBuffer(mCommandBuffer.Count - 1))) Then
                        status = HCI_CMD_ERROR_UNSPECIFIED
                    End If

                    'send command complete event in reply
                    SendCmdCompleteEvent(status)

                Case HCI_OCF_LETE

                    'perform test end
                    If DutFailed(DutLete(receivedPackets)) Then
                        status = HCI_CMD_ERROR_UNSPECIFIED
                    End If

                    'send command complete event with returned parameters
                    SendLeTeCmdCompleteEvent(status, receivedPackets)

                Case Else
                    ' The tester always gets a reply before the comms error is raised.
                    SendCmdCompleteEvent(HCI_CMD_ERROR_UNKNOWN_CMD)
                    ReportDataReceived()
                    TesterCommsError("Unknown LE command received from tester")

            End Select

        Else

            'don't know what command was received - send unknown command event
            SendCmdCompleteEvent(HCI_CMD_ERROR_UNKNOWN_CMD)
            ReportDataReceived()
            TesterCommsError("Unknown command received from tester")

        End If

        'hit an unknown DUT error? 
        If (Not CommsError()) AndAlso (status <> HCI_CMD_SUCCESS) Then
            DutError()
        End If

    End Sub

End Class
