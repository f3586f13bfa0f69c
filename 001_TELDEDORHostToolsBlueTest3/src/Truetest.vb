''' <summary>
''' The program's wrapper of the chip's TestEngine.dll: it opens the engine on the transport the
''' user chose, knows the chip it found, and declares the engine's functions that the tests call.
''' </summary>
Public Class Truetest
    Implements IDeviceControl

    ''' <summary>
    ''' GetChipVersion compares the engine's result with this value, and any other value is treated
    ''' as a failure.
    ''' </summary>
    Public Const BTRC_SUCCESS As Integer = 1
    Public Const RADIOTEST_ARG_NONE As UShort = 0

    ''' <summary>
    ''' Set once by the constructor. It receives the connect line and the chip version line, both in
    ''' the Bluetest window.
    ''' </summary>
    Private ReadOnly mReporter As IReporter
    ''' <summary>
    ''' Must be set through Transport before Connect, which reads its Type, Port and BaudRate. If it
    ''' is still Nothing, Connect fails with a NullReferenceException.
    ''' </summary>
    Private mTransport As ITransport

    ''' <summary>The engine's handle while connected, 0 otherwise.</summary>
    Public truetest_handle As UInteger
    ''' <summary>
    ''' Filled by Connect from teGetChipFamily. Disconnect does not clear it, so it keeps the value
    ''' from the last successful connection.
    ''' </summary>
    Public ChipFamily As Integer
    ''' <summary>
    ''' True only when teSupportsHq returned exactly 1. Any other return value leaves it False.
    ''' </summary>
    Public hqSupported As Boolean
    ''' <summary>
    ''' Starts empty so that ChipName never returns Nothing before the first connection. Each
    ''' successful Connect overwrites it.
    ''' </summary>
    Private mChipName As String = ""

    ''' <summary>
    ''' Only stores the reporter. Nothing is opened until Connect is called.
    ''' </summary>
    Public Sub New(ByVal reporter As IReporter)
        mReporter = reporter
    End Sub

    ''' <summary>
    ''' A plain get and set. Changing the transport does not reopen the engine; the new value takes
    ''' effect on the next Connect.
    ''' </summary>
    Public Property Transport() As ITransport Implements IDeviceControl.Transport
        Get
            Return mTransport
        End Get
        Set(ByVal value As ITransport)
            mTransport = value
        End Set
    End Property

    ''' <summary>
    ''' Holds the name read at the last successful Connect, and still returns it after Disconnect.
    ''' </summary>
    Public ReadOnly Property ChipName() As String Implements IDeviceControl.ChipName
        Get
            Return mChipName
        End Get
    End Property

    ''' <summary>
    ''' Derived from the handle alone, without asking the engine. It is True from a nonzero teOpen
    ''' result until Disconnect zeroes the handle.
    ''' </summary>
    Public ReadOnly Property Connected() As Boolean Implements IDeviceControl.Connected
        Get
            Return truetest_handle <> 0
        End Get
    End Property

    ''' <summary>
    ''' Opens the engine, then reads the chip's name, family and HQ support, in that order, all on
    ''' the new handle, and reports the connection. It returns False only when teOpen gives 0. In
    ''' that case the handle stays 0, and ChipName, ChipFamily and hqSupported keep their earlier
    ''' values.
    ''' </summary>
    Public Function Connect() As Boolean Implements IDeviceControl.Connect
        ' Any handle still open is closed first. Calling Connect again therefore releases the old
        ' handle, and a failed reconnect leaves the object disconnected rather than holding the
        ' old handle.
        Disconnect()
        ' The transport type is passed as its integer value, together with the port string and the
        ' baud rate converted with CInt.
        truetest_handle = teOpen(CInt(mTransport.Type), mTransport.Port, CInt(mTransport.BaudRate))
        ' A handle of 0 means the engine opened nothing, so none of the chip queries below are
        ' attempted.
        If truetest_handle = 0 Then
            Return False
        End If
        ' The buffer's capacity, 32 characters, is passed as the length, so the engine is told how
        ' much room the name has.
        Dim name As New StringBuilder(32)
        teGetChipName(truetest_handle, name, name.Capacity)
        mChipName = name.ToString()
        ChipFamily = teGetChipFamily(truetest_handle)
        ' Only a return of exactly 1 counts as support.
        hqSupported = (teSupportsHq(truetest_handle) = 1)
        ' The transport type is formatted by name. For example, a BC5 chip on BCSP reports
        ' "Connected to BC5 on TRANS_BCSP" followed by the port.
        mReporter.Report(IReporter.ReportWindows.Bluetest, String.Format("Connected to {0} on {1} {2}", ChipName, mTransport.Type, mTransport.Port))
        Return True
    End Function

    ''' <summary>
    ''' When the handle is already 0, this does nothing, so calling it twice is harmless. The handle
    ''' is zeroed whatever teClose returns, which turns Connected False.
    ''' </summary>
    Public Sub Disconnect() Implements IDeviceControl.Disconnect
        If truetest_handle <> 0 Then
            teClose(truetest_handle)
            truetest_handle = 0
        End If
    End Sub

    ''' <summary>Reports the chip's version; returns BTRC_SUCCESS when it could be read.</summary>
    Public Function GetChipVersion() As Integer
        ' The engine writes the version into this variable by reference.
        Dim version As UShort
        ' Uses whatever handle is current, including 0 when disconnected. The result is passed
        ' back unchanged.
        Dim result As Integer = teGetChipVersion(truetest_handle, version)
        If result = BTRC_SUCCESS Then
            ' X4 pads to four hex digits. For example, a version of 10752 on a BC5 is reported as
            ' "Chip version: BC5 0x2A00".
            mReporter.Report(IReporter.ReportWindows.Bluetest, String.Format("Chip version: {0} 0x{1:X4}", ChipName, version))
        Else
            mReporter.Report(IReporter.ReportWindows.Bluetest, "Chip version could not be read")
        End If
        ' Returns the engine's raw code rather than a Boolean, so callers compare it with
        ' BTRC_SUCCESS themselves.
        Return result
    End Function

    ' Engine
    Private Declare Ansi Function teOpen Lib "TestEngine.dll" (ByVal transport As Integer, ByVal port As String, ByVal baudRate As Integer) As UInteger
    ''' <summary>
    ''' Private, and called only by Disconnect, so the handle is released in one place.
    ''' </summary>
    Private Declare Function teClose Lib "TestEngine.dll" (ByVal handle As UInteger) As Integer
    ''' <summary>
    ''' Declare Ansi marshals the StringBuilder as a character buffer that the engine fills in
    ''' place. The text is read back with ToString in Connect.
    ''' </summary>
    Private Declare Ansi Function teGetChipName Lib "TestEngine.dll" (ByVal handle As UInteger, ByVal name As StringBuilder, ByVal length As Integer) As Integer
    Private Declare Function teGetChipFamily Lib "TestEngine.dll" (ByVal handle As UInteger) As Integer
    Private Declare Function teSupportsHq Lib "TestEngine.dll" (ByVal handle As UInteger) As Integer
    ''' <summary>
    ''' The version comes back through the ByRef argument; the return value is the status code.
    ''' </summary>
    Private Declare Function teGetChipVersion Lib "TestEngine.dll" (ByVal handle As UInteger, ByRef version As UShort) As Integer
    Public Declare Function teGetLastError Lib "TestEngine.dll" (ByVal handle As UInteger) As UInteger
    ''' <summary>
    ''' The MIB value comes back by reference. On HYDRA, the tests expect trim 0x40 to give MIB
    ''' value 0x20.
    ''' </summary>
    Public Declare Function teMcSetXtalFreqTrim Lib "TestEngine.dll" (ByVal handle As UInteger, ByVal trim As UShort, ByRef mibValue As Short) As Integer

    ' BCCMDs
    Public Declare Function bccmdSetColdReset Lib "TestEngine.dll" (ByVal handle As UInteger, ByVal timeout As Integer) As Integer
    ''' <summary>
    ''' Both reset calls take the handle and a timeout, passed through as an Integer.
    ''' </summary>
    Public Declare Function bccmdSetWarmReset Lib "TestEngine.dll" (ByVal handle As UInteger, ByVal timeout As Integer) As Integer
    ''' <summary>
    ''' The tests expect fault 0 to report success, and fault 1 to make the next warm reset fail
    ''' until a cold reset follows.
    ''' </summary>
    Public Declare Function bccmdProvokeFault Lib "TestEngine.dll" (ByVal handle As UInteger, ByVal fault As UShort) As Integer
    Public Declare Function bccmdEnableDeviceConnect Lib "TestEngine.dll" (ByVal handle As UInteger) As Integer
    Public Declare Function bccmdEnableDeviceUnderTestMode Lib "TestEngine.dll" (ByVal handle As UInteger) As Integer
    ''' <summary>
    ''' The mask and values are 16-bit, returned by reference. After Set PIO with 00F0 and 00A0,
    ''' this reads back mask 0x00F0 and values 0x00A0.
    ''' </summary>
    Public Declare Function bccmdGetPio Lib "TestEngine.dll" (ByVal handle As UInteger, ByRef mask As UShort, ByRef values As UShort) As Integer
    Public Declare Function bccmdSetPio Lib "TestEngine.dll" (ByVal handle As UInteger, ByVal mask As UShort, ByVal values As UShort) As Integer
    ''' <summary>
    ''' The 32-bit PIO calls report failing lines through errLines, by reference.
    ''' </summary>
    Public Declare Function bccmdMapPio32 Lib "TestEngine.dll" (ByVal handle As UInteger, ByVal mask As UInteger, ByVal pios As UInteger, ByRef errLines As UInteger) As Integer
    Public Declare Function bccmdGetPio32 Lib "TestEngine.dll" (ByVal handle As UInteger, ByRef direction As UInteger, ByRef value As UInteger) As Integer
    Public Declare Function bccmdSetPio32 Lib "TestEngine.dll" (ByVal handle As UInteger, ByVal mask As UInteger, ByVal direction As UInteger, ByVal value As UInteger, ByRef errLines As UInteger) As Integer

    ' Persistent store
    Public Declare Function psRead Lib "TestEngine.dll" (ByVal handle As UInteger, ByVal key As UShort, ByVal store As UShort, ByVal length As UShort, <[In](), Out()> ByVal data As UShort(), ByRef storage As UShort) As Integer
    ''' <summary>
    ''' The crystal offset is a signed Short, read by reference here and written by value below.
    ''' </summary>
    Public Declare Function psReadXtalOffset Lib "TestEngine.dll" (ByVal handle As UInteger, ByRef offset As Short) As Integer
    Public Declare Function psWriteXtalOffset Lib "TestEngine.dll" (ByVal handle As UInteger, ByVal offset As Short) As Integer

    ' Radio test configuration
    Public Declare Function radiotestCalcXtalOffset Lib "TestEngine.dll" (ByVal nominalMhz As Double, ByVal actualMhz As Double, ByRef offset As Short) As Integer
    ''' <summary>
    ''' radiotestCalcXtalOffset, declared just above, is the only engine function in this class that
    ''' takes no handle; it works from the two frequencies alone. This call and radiotestCfgFreqMs
    ''' have the same signature, and only the name of the last parameter differs.
    ''' </summary>
    Public Declare Function radiotestCfgFreq Lib "TestEngine.dll" (ByVal handle As UInteger, ByVal txRxIntervalUs As UShort, ByVal loopbackUs As UShort, ByVal reportIntervalS As UShort) As Integer
    Public Declare Function radiotestCfgFreqMs Lib "TestEngine.dll" (ByVal handle As UInteger, ByVal txRxIntervalUs As UShort, ByVal loopbackUs As UShort, ByVal reportIntervalMs As UShort) As Integer
    Public Declare Function radiotestCfgPkt Lib "TestEngine.dll" (ByVal handle As UInteger, ByVal packetType As UShort, ByVal packetSize As UShort) As Integer
    Public Declare Function radiotestCfgBitError Lib "TestEngine.dll" (ByVal handle As UInteger, ByVal sampleSize As UInteger, ByVal resetCounts As Byte) As Integer
    ''' <summary>
    ''' The attenuation, like the IF offset and TX power below, is a signed Short. The trim and
    ''' level arguments are unsigned.
    ''' </summary>
    Public Declare Function radiotestCfgTxPaAtten Lib "TestEngine.dll" (ByVal handle As UInteger, ByVal atten As Short) As Integer
    Public Declare Function radiotestCfgTxIf Lib "TestEngine.dll" (ByVal handle As UInteger, ByVal offset As Short) As Integer
    Public Declare Function radiotestCfgXtalFtrim Lib "TestEngine.dll" (ByVal handle As UInteger, ByVal trim As UShort) As Integer
    ''' <summary>
    ''' The UAP is 16 bits and the LAP 32 bits.
    ''' </summary>
    Public Declare Function radiotestCfgUapLap Lib "TestEngine.dll" (ByVal handle As UInteger, ByVal uap As UShort, ByVal lap As UInteger) As Integer
    Public Declare Function radiotestCfgIqTrim Lib "TestEngine.dll" (ByVal handle As UInteger, ByVal trim As UShort) As Integer
    Public Declare Function radiotestCfgTxTrim Lib "TestEngine.dll" (ByVal handle As UInteger, ByVal trim As UShort) As Integer
    Public Declare Function radiotestCfgLoLvl Lib "TestEngine.dll" (ByVal handle As UInteger, ByVal level As UShort) As Integer
    Public Declare Function radiotestCfgHoppingSeq Lib "TestEngine.dll" (ByVal handle As UInteger, ByVal channels As UShort()) As Integer
    Public Declare Function radiotestCfgTxPower Lib "TestEngine.dll" (ByVal handle As UInteger, ByVal power As Short) As Integer

    ' Radio tests
    Public Declare Function radiotestPause Lib "TestEngine.dll" (ByVal handle As UInteger) As Integer
    Public Declare Function radiotestDeepSleep Lib "TestEngine.dll" (ByVal handle As UInteger) As Integer
    Public Declare Function radiotestRadioStatus Lib "TestEngine.dll" (ByVal handle As UInteger) As Integer
    Public Declare Function radiotestRadioStatusArray Lib "TestEngine.dll" (ByVal handle As UInteger) As Integer
    ''' <summary>
    ''' The frequency and PA arguments are UShort, so a value above 65535 cannot reach the engine.
    ''' Only the modulation frequency is signed.
    ''' </summary>
    Public Declare Function radiotestTxstart Lib "TestEngine.dll" (ByVal handle As UInteger, ByVal loFreq As UShort, ByVal intPA As UShort, ByVal extPA As UShort, ByVal modulationFreq As Short) As Integer
    Public Declare Function radiotestTxdata1 Lib "TestEngine.dll" (ByVal handle As UInteger, ByVal loFreq As UShort, ByVal intPA As UShort, ByVal extPA As UShort) As Integer
    Public Declare Function radiotestTxdata2 Lib "TestEngine.dll" (ByVal handle As UInteger, ByVal loFreq As UShort, ByVal intPA As UShort, ByVal extPA As UShort) As Integer
    Public Declare Function radiotestTxdata3 Lib "TestEngine.dll" (ByVal handle As UInteger, ByVal loFreq As UShort, ByVal intPA As UShort, ByVal extPA As UShort) As Integer
    Public Declare Function radiotestTxdata4 Lib "TestEngine.dll" (ByVal handle As UInteger, ByVal loFreq As UShort, ByVal intPA As UShort, ByVal extPA As UShort) As Integer
    Public Declare Function radiotestLoopback Lib "TestEngine.dll" (ByVal handle As UInteger, ByVal loFreq As UShort, ByVal intPA As UShort, ByVal extPA As UShort) As Integer
    Public Declare Function radiotestRxstart1 Lib "TestEngine.dll" (ByVal handle As UInteger, ByVal loFreq As UShort, ByVal hiSide As Byte, ByVal attenuation As UShort) As Integer
    Public Declare Function radiotestRxstart2 Lib "TestEngine.dll" (ByVal handle As UInteger, ByVal loFreq As UShort, ByVal hiSide As Byte, ByVal attenuation As UShort, ByVal samples As UShort) As Integer
    Public Declare Function radiotestRxdata1 Lib "TestEngine.dll" (ByVal handle As UInteger, ByVal loFreq As UShort, ByVal hiSide As Byte, ByVal attenuation As UShort) As Integer
    ''' <summary>
    ''' Rxdata2 and Ber2 take a country code where Rxdata1 and Ber1 take a frequency. Their other
    ''' arguments are the same.
    ''' </summary>
    Public Declare Function radiotestRxdata2 Lib "TestEngine.dll" (ByVal handle As UInteger, ByVal countryCode As UShort, ByVal hiSide As Byte, ByVal attenuation As UShort) As Integer
    Public Declare Function radiotestBer1 Lib "TestEngine.dll" (ByVal handle As UInteger, ByVal loFreq As UShort, ByVal hiSide As Byte, ByVal attenuation As UShort, ByVal sampleSize As UInteger) As Integer
    Public Declare Function radiotestBer2 Lib "TestEngine.dll" (ByVal handle As UInteger, ByVal countryCode As UShort, ByVal hiSide As Byte, ByVal attenuation As UShort, ByVal sampleSize As UInteger) As Integer
    ''' <summary>
    ''' Unlike the receive BER tests, the loopback BER test takes PA levels rather than a hiSide
    ''' byte and an attenuation.
    ''' </summary>
    Public Declare Function radiotestBerLoopback Lib "TestEngine.dll" (ByVal handle As UInteger, ByVal loFreq As UShort, ByVal intPA As UShort, ByVal extPA As UShort, ByVal sampleSize As UInteger) As Integer
    Public Declare Function radiotestSettle Lib "TestEngine.dll" (ByVal handle As UInteger, ByVal firstChannel As UShort, ByVal lastChannel As UShort) As Integer
    ''' <summary>
    ''' All of the BLE test commands go through this one call, which is selected by command. The
    ''' channel, length and payload are single bytes.
    ''' </summary>
    Public Declare Function radiotestBle Lib "TestEngine.dll" (ByVal handle As UInteger, ByVal command As UShort, ByVal channel As Byte, ByVal length As Byte, ByVal payload As Byte) As Integer

    ' Audio tests
    Public Declare Function radiotestPcmLb Lib "TestEngine.dll" (ByVal handle As UInteger, ByVal pcmMode As UShort) As Integer
    Public Declare Function radiotestPcmExtLb Lib "TestEngine.dll" (ByVal handle As UInteger, ByVal pcmMode As UShort) As Integer
    ''' <summary>
    ''' The If variants add a PCM interface number to the same arguments.
    ''' </summary>
    Public Declare Function radiotestPcmLbIf Lib "TestEngine.dll" (ByVal handle As UInteger, ByVal pcmMode As UShort, ByVal pcmInterface As UShort) As Integer
    Public Declare Function radiotestPcmExtLbIf Lib "TestEngine.dll" (ByVal handle As UInteger, ByVal pcmMode As UShort, ByVal pcmInterface As UShort) As Integer
    Public Declare Function radiotestStereoCodecLB Lib "TestEngine.dll" (ByVal handle As UInteger, ByVal sampleRate As UShort, ByVal route As UShort) As Integer
    ''' <summary>
    ''' The DC offset is signed, so negative values such as -100 can be passed.
    ''' </summary>
    Public Declare Function radiotestPcmTone Lib "TestEngine.dll" (ByVal handle As UInteger, ByVal frequency As UShort, ByVal amplitude As UShort, ByVal dcOffset As Short) As Integer
    Public Declare Function radiotestPcmToneIf Lib "TestEngine.dll" (ByVal handle As UInteger, ByVal frequency As UShort, ByVal amplitude As UShort, ByVal dcOffset As Short, ByVal pcmInterface As UShort) As Integer
    ''' <summary>
    ''' The stereo variant adds a channel number to the tone arguments.
    ''' </summary>
    Public Declare Function radiotestPcmToneStereo Lib "TestEngine.dll" (ByVal handle As UInteger, ByVal frequency As UShort, ByVal amplitude As UShort, ByVal dcOffset As Short, ByVal channel As UShort) As Integer
    Public Declare Function radiotestPcmTimingIn Lib "TestEngine.dll" (ByVal handle As UInteger, ByVal pio As UShort, ByVal mode As UShort) As Integer
    Public Declare Function radiotestPcmTimingInIf Lib "TestEngine.dll" (ByVal handle As UInteger, ByVal pio As UShort, ByVal mode As UShort, ByVal pcmInterface As UShort) As Integer
    ''' <summary>
    ''' Takes only the handle.
    ''' </summary>
    Public Declare Function radiotestCtsRtsLb Lib "TestEngine.dll" (ByVal handle As UInteger) As Integer

    ' Host query results
    Public Declare Function hqGetRadioStatus Lib "TestEngine.dll" (ByVal handle As UInteger, <[In](), Out()> ByVal status As UShort(), ByVal timeout As Integer) As Integer
    ''' <summary>
    ''' The status array is marked In and Out so that the engine's results are copied back into it.
    ''' No length is passed, so the caller's array must be as large as the engine writes.
    ''' </summary>
    Public Declare Function hqGetRadioStatusArray Lib "TestEngine.dll" (ByVal handle As UInteger, <[In](), Out()> ByVal status As UShort(), ByVal timeout As Integer) As Integer
    ''' <summary>
    ''' The timeout comes before the array here, as it does for hqGetBer and hqGetRssi; the two
    ''' radio status calls take it last.
    ''' </summary>
    Public Declare Function hqGetRxdata Lib "TestEngine.dll" (ByVal handle As UInteger, ByVal timeout As Integer, <[In](), Out()> ByVal data As UShort()) As Integer
    Public Declare Function hqGetBer Lib "TestEngine.dll" (ByVal handle As UInteger, ByVal timeout As Integer, <[In](), Out()> ByVal data As UInteger()) As Integer
    ''' <summary>
    ''' The samples argument gives the number of RSSI readings requested. The data array must hold
    ''' them.
    ''' </summary>
    Public Declare Function hqGetRssi Lib "TestEngine.dll" (ByVal handle As UInteger, ByVal timeout As Integer, ByVal samples As UShort, <[In](), Out()> ByVal data As UShort()) As Integer
    ''' <summary>
    ''' The received packet count comes back by reference.
    ''' </summary>
    Public Declare Function hqGetBleRxPktCount Lib "TestEngine.dll" (ByVal handle As UInteger, ByVal timeout As Integer, ByRef count As UShort) As Integer

    ' Frequency trim
    Public Declare Function refEpGetRssiDbm Lib "TestEngine.dll" (ByVal handle As UInteger, ByVal freqMhz As UShort, ByVal reference As Double, ByRef rssiDbm As Double) As Integer
    ''' <summary>
    ''' The offset in ppm comes back by reference as a Double, averaged over the given number of
    ''' samples.
    ''' </summary>
    Public Declare Function get_freq_offset Lib "TestEngine.dll" (ByVal handle As UInteger, ByRef offsetPpm As Double, ByVal samples As Integer) As Integer
End Class
