#Region "Includes"
Imports TELDEDOR.HostTools.Common.TestControl
#End Region

''' <summary>
''' This class is designed to communicate directly with a tester over a comms interface.
''' It implements a custom binary protocol defined in the TELDEDOR 8554 specific test specification.
''' </summary>
''' <remarks></remarks>
Public Class UetTesterInterfaceTwoWire
    Inherits UetTesterInterface

    Private Const NUM_CMD_EVENT_BYTES As Integer = 2

    Private Const CMD_RESET As UShort = &H0
    Private Const CMD_LERT As UShort = &H1
    Private Const CMD_LETT As UShort = &H2
    Private Const CMD_LETE As UShort = &H3

    Public Sub New(ByVal aReporter As IReporter, _
                   ByVal aUetEngine As UetEngine)

        'call parent constructor
        MyBase.New(aReporter, aUetEngine)

    End Sub

    Protected Overrides Sub ProcessCommand()

        'wait for enough bytes to tell us the command we're going to be executing
        If (mCommandBuffer.Count = NUM_CMD_EVENT_BYTES) Then

            'enough data to have everything - process it
            ProcessTwoWireCommand()
            mCommandBuffer.Clear()

        ElseIf mCommandBuffer.Count > NUM_CMD_EVENT_BYTES Then

            'too many bytes received - report error
            ReportDataReceived()
            TesterCommsError("Too many bytes received from tester")

        End If

    End Sub

    Private Sub SendStatusEvent(ByVal aSuccess As Boolean)

        'build event - nothing interesting to report back
        Dim returnEvent(NUM_CMD_EVENT_BYTES - 1) As Byte
        If Not aSuccess Then
            returnEvent(0) = &H1
        End If
        TesterWrite(returnEvent)

    End Sub

    Private Sub SendPacketReportEvent(ByVal aRxPackets As UShort)

        'build LE test end packet report
        Dim returnEvent(NUM_CMD_EVENT_BYTES - 1) As Byte
        ' The top bit marks a packet report so the tester can tell it from a status event,
        ' whose first byte is 0 or 1. Only 15 bits of the count fit; 0x1234 is sent as 92 34.
        returnEvent(0) = &H80 Or CByte((aRxPackets And &H7F00) >> 8)
        returnEvent(1) = CByte(aRxPackets And &HFF)
        TesterWrite(returnEvent)

    End Sub

    Private Sub ProcessTwoWireCommand()

        'parse 2 byte (16 bit) command code
        'format is 2 bit command CMD, 14 bit data
        Dim command As Byte = (mCommandBuffer(0) And &HC0) >> 6
        Dim encounteredError As Integer = 0
        Dim receivedPackets As UShort

        'determine what's taking place
        Select Case command

            Case CMD_RESET

                'perform the DUT reset
                encounteredError = DutReset()
                SendStatusEvent(Not DutFailed(encounteredError))

            Case CMD_LERT

                'enable the DUT in LE receive mode
                encounteredError = DutLert(mCommandBuffer(0) And &H3F)
                SendStatusEvent(Not DutFailed(encounteredError))

            Case CMD_LETT

                'enable the DUT in LE transmit mode
                encounteredError = DutLett(mCommandBuffer(0) And &H3F, _
                                           (mCommandBuffer(1) And &HFC) >> 2, _
                                           mCommandBuffer(1) And &H3)
                SendStatusEvent(Not DutFailed(encounteredError))

            Case CMD_LETE

                'stop LE test mode on the DUT
                encounteredError = DutLete(receivedPackets)
                If Not DutFailed(encounteredError) Then
                    SendPacketReportEvent(receivedPackets)
                Else
                    SendStatusEvent(False)
                End If

        End Select

        'have we encountered some sort of unexpected error at DUT stage?
        If (Not CommsError()) AndAlso DutFailed(encounteredError) Then
            DutError()
        End If

    End Sub

End Class
