''' <summary>
''' The functions of uEnergyTest.dll, the low-energy chip's test engine, that the program calls.
''' Each returns UETERR_NO_ERROR (0) on success, 1 for success with a warning, and else an error
''' whose text uetGetLastError gives. Strings go as ANSI; a Nothing string passes a null pointer.
''' </summary>
Public Module uEnergyTest
    ''' <summary>
    ''' Only 0 equals this constant, so a check for equality with it alone treats the warning result
    ''' 1 as a failure.
    ''' </summary>
    Public Const UETERR_NO_ERROR As Integer = 0

    ''' <summary>
    ''' Every DllImport in this module names the library through this constant.
    ''' </summary>
    Private Const DLL As String = "uEnergyTest.dll"

    ' Engine and connection
    <DllImport(DLL, CharSet:=CharSet.Ansi)> Public Function uetGetVersionInfo(ByRef major As UShort, ByRef minor As UShort, ByRef patch As UShort, ByRef build As UShort) As Integer
    End Function
    ''' <summary>
    ''' The keys and values are written into the two StringBuilders, which must already have room
    ''' for them. The maximum length and the count come back by reference.
    ''' </summary>
    <DllImport(DLL, CharSet:=CharSet.Ansi)> Public Function uetGetTransports(ByRef maxLength As UShort, ByVal keys As StringBuilder, ByVal values As StringBuilder, ByRef count As UShort) As Integer
    End Function
    ''' <summary>
    ''' The handle comes back by reference as an IntPtr, which is pointer-sized on both 32-bit and
    ''' 64-bit processes. The return value is the error code, not the handle.
    ''' </summary>
    <DllImport(DLL, CharSet:=CharSet.Ansi)> Public Function uetOpen(ByVal trans As String, ByVal ptestFile As String, ByRef handle As IntPtr) As Integer
    End Function
    ''' <summary>
    ''' Takes the handle that uetOpen returned.
    ''' </summary>
    <DllImport(DLL, CharSet:=CharSet.Ansi)> Public Function uetClose(ByVal handle As IntPtr) As Integer
    End Function
    ''' <summary>
    ''' The return type is IntPtr rather than String, so the marshaller does not try to free the
    ''' engine's text. The caller reads the ANSI string from the pointer with
    ''' Marshal.PtrToStringAnsi.
    ''' </summary>
    <DllImport(DLL, CharSet:=CharSet.Ansi)> Public Function uetGetLastError(ByVal handle As IntPtr) As IntPtr
    End Function
    ''' <summary>
    ''' The chip ID comes back by reference.
    ''' </summary>
    <DllImport(DLL, CharSet:=CharSet.Ansi)> Public Function uetGetChipId(ByVal handle As IntPtr, ByRef chipId As UShort) As Integer
    End Function

    ' Firmware
    <DllImport(DLL, CharSet:=CharSet.Ansi)> Public Function uetGetFwBuildId(ByVal handle As IntPtr, ByRef buildId As UShort) As Integer
    End Function
    ''' <summary>
    ''' The length comes back by reference alongside the text written into the StringBuilder.
    ''' </summary>
    <DllImport(DLL, CharSet:=CharSet.Ansi)> Public Function uetGetFwBuildInfo(ByVal handle As IntPtr, ByRef length As UShort, ByVal info As StringBuilder) As Integer
    End Function
    <DllImport(DLL, CharSet:=CharSet.Ansi)> Public Function uetGetUciVersion(ByVal handle As IntPtr, ByRef version As UShort) As Integer
    End Function
    ''' <summary>
    ''' The PtFw queries take the firmware file's path as an ANSI string.
    ''' </summary>
    <DllImport(DLL, CharSet:=CharSet.Ansi)> Public Function uetGetPtFwBuildId(ByVal handle As IntPtr, ByVal ptestFile As String, ByRef buildId As UShort) As Integer
    End Function
    <DllImport(DLL, CharSet:=CharSet.Ansi)> Public Function uetGetPtFwBuildInfo(ByVal handle As IntPtr, ByVal ptestFile As String, ByRef length As UShort, ByVal info As StringBuilder) As Integer
    End Function
    <DllImport(DLL, CharSet:=CharSet.Ansi)> Public Function uetGetPtFwCsVersion(ByVal handle As IntPtr, ByVal ptestFile As String, ByRef version As UShort) As Integer
    End Function
    ''' <summary>
    ''' Unlike the three PtFw queries above, this one takes no file path and returns a 32-bit
    ''' version.
    ''' </summary>
    <DllImport(DLL, CharSet:=CharSet.Ansi)> Public Function uetGetPtFwApiVersion(ByVal handle As IntPtr, ByRef version As UInteger) As Integer
    End Function
    ''' <summary>
    ''' The cache load type is passed as a single byte.
    ''' </summary>
    <DllImport(DLL, CharSet:=CharSet.Ansi)> Public Function uetLoadPtFirmware(ByVal handle As IntPtr, ByVal ptestFile As String, ByVal cacheLoadType As Byte) As Integer
    End Function

    ' Configuration store (CS) cache
    <DllImport(DLL, CharSet:=CharSet.Ansi)> Public Function uetCsCacheOtauApp(ByVal handle As IntPtr, ByVal otauVersion As UShort, ByVal appOffsetBytes As UInteger) As Integer
    End Function
    ''' <summary>
    ''' Both the NVM type and the verify flag are single bytes.
    ''' </summary>
    <DllImport(DLL, CharSet:=CharSet.Ansi)> Public Function uetCsCacheReadFromChip(ByVal handle As IntPtr, ByVal nvmType As Byte, ByVal verify As Byte) As Integer
    End Function
    ''' <summary>
    ''' Reads the cache from the file named by the ANSI path.
    ''' </summary>
    <DllImport(DLL, CharSet:=CharSet.Ansi)> Public Function uetCsCacheReadFromFile(ByVal handle As IntPtr, ByVal file As String) As Integer
    End Function
    <DllImport(DLL, CharSet:=CharSet.Ansi)> Public Function uetCsCacheGetVersion(ByVal handle As IntPtr, ByRef version As UShort) As Integer
    End Function
    ''' <summary>
    ''' The three PIO numbers are single bytes.
    ''' </summary>
    <DllImport(DLL, CharSet:=CharSet.Ansi)> Public Function uetNvmSetSFlashPios(ByVal handle As IntPtr, ByVal clockPio As Byte, ByVal misoPio As Byte, ByVal reserved As Byte) As Integer
    End Function

    ' Radio
    <DllImport(DLL, CharSet:=CharSet.Ansi)> Public Function uetRadCwStart(ByVal handle As IntPtr, ByVal channel As Byte, ByVal freqMhz As UShort) As Integer
    End Function
    ''' <summary>
    ''' Takes only the handle, with no channel or mode.
    ''' </summary>
    <DllImport(DLL, CharSet:=CharSet.Ansi)> Public Function uetRadStop(ByVal handle As IntPtr) As Integer
    End Function
    <DllImport(DLL, CharSet:=CharSet.Ansi)> Public Function uetRadSetXtalTrim(ByVal handle As IntPtr, ByVal trim As UShort) As Integer
    End Function
    ''' <summary>
    ''' Unlike the TestEngine version, this takes a handle. The offset comes back by reference as a
    ''' signed Short.
    ''' </summary>
    <DllImport(DLL, CharSet:=CharSet.Ansi)> Public Function uetRadCalcXtalOffset(ByVal handle As IntPtr, ByVal nominalMhz As Double, ByVal actualMhz As Double, ByRef offsetPpm As Short) As Integer
    End Function
    <DllImport(DLL, CharSet:=CharSet.Ansi)> Public Function uetRadTxSetPowerLevel(ByVal handle As IntPtr, ByVal level As Byte) As Integer
    End Function
    ''' <summary>
    ''' The channel, length and payload type are single bytes, and the packet count is a UShort.
    ''' </summary>
    <DllImport(DLL, CharSet:=CharSet.Ansi)> Public Function uetRadTxStart(ByVal handle As IntPtr, ByVal channel As Byte, ByVal length As Byte, ByVal payloadType As Byte, ByVal packets As UShort) As Integer
    End Function
    ''' <summary>
    ''' The number of packets still to send comes back by reference.
    ''' </summary>
    <DllImport(DLL, CharSet:=CharSet.Ansi)> Public Function uetRadTxGetPkts(ByVal handle As IntPtr, ByRef packetsLeft As UShort) As Integer
    End Function
    <DllImport(DLL, CharSet:=CharSet.Ansi)> Public Function uetRadRxStart(ByVal handle As IntPtr, ByVal channel As Byte) As Integer
    End Function
    ''' <summary>
    ''' The running packet count comes back by reference.
    ''' </summary>
    <DllImport(DLL, CharSet:=CharSet.Ansi)> Public Function uetRadRxGetPkts(ByVal handle As IntPtr, ByRef packets As UShort) As Integer
    End Function
    ''' <summary>
    ''' Returns three results by reference: the packet count, a signed average RSSI, and a 32-bit
    ''' count of CRC errors.
    ''' </summary>
    <DllImport(DLL, CharSet:=CharSet.Ansi)> Public Function uetRadRxGetResults(ByVal handle As IntPtr, ByRef packets As UShort, ByRef averageRssi As Short, ByRef crcErrors As Integer) As Integer
    End Function

    ' PIO, AIO, LED and UART
    <DllImport(DLL, CharSet:=CharSet.Ansi)> Public Function uetPioAssign(ByVal handle As IntPtr, ByVal mask As UInteger, ByVal direction As UInteger) As Integer
    End Function
    ''' <summary>
    ''' The 32-bit calls use UInteger masks, and the 64-bit calls below use ULong masks with the
    ''' same argument order.
    ''' </summary>
    <DllImport(DLL, CharSet:=CharSet.Ansi)> Public Function uetPioSet(ByVal handle As IntPtr, ByVal mask As UInteger, ByVal state As UInteger) As Integer
    End Function
    <DllImport(DLL, CharSet:=CharSet.Ansi)> Public Function uetPioGet(ByVal handle As IntPtr, ByRef direction As UInteger, ByRef state As UInteger) As Integer
    End Function
    <DllImport(DLL, CharSet:=CharSet.Ansi)> Public Function uetPioAssign64(ByVal handle As IntPtr, ByVal mask As ULong, ByVal direction As ULong) As Integer
    End Function
    <DllImport(DLL, CharSet:=CharSet.Ansi)> Public Function uetPioSet64(ByVal handle As IntPtr, ByVal mask As ULong, ByVal state As ULong) As Integer
    End Function
    <DllImport(DLL, CharSet:=CharSet.Ansi)> Public Function uetPioGet64(ByVal handle As IntPtr, ByRef direction As ULong, ByRef state As ULong) As Integer
    End Function
    ''' <summary>
    ''' AIO lines are addressed by a single byte, with voltages in millivolts as a UShort.
    ''' </summary>
    <DllImport(DLL, CharSet:=CharSet.Ansi)> Public Function uetAioSet(ByVal handle As IntPtr, ByVal line As Byte, ByVal millivolts As UShort) As Integer
    End Function
    <DllImport(DLL, CharSet:=CharSet.Ansi)> Public Function uetAioGet(ByVal handle As IntPtr, ByVal line As Byte, ByRef millivolts As UShort) As Integer
    End Function
    ''' <summary>
    ''' uetLedSet selects LEDs with a 32-bit mask, while uetLedSetSingle takes one PIO number. Their
    ''' remaining arguments are the same.
    ''' </summary>
    <DllImport(DLL, CharSet:=CharSet.Ansi)> Public Function uetLedSet(ByVal handle As IntPtr, ByVal mask As UInteger, ByVal mode As Byte, ByVal intervalMs As UShort, ByVal brightness As Byte) As Integer
    End Function
    <DllImport(DLL, CharSet:=CharSet.Ansi)> Public Function uetLedSetSingle(ByVal handle As IntPtr, ByVal pio As Byte, ByVal mode As Byte, ByVal intervalMs As UShort, ByVal brightness As Byte) As Integer
    End Function
    ''' <summary>
    ''' The port name is passed as an ANSI string.
    ''' </summary>
    <DllImport(DLL, CharSet:=CharSet.Ansi)> Public Function uetUartLbTest(ByVal handle As IntPtr, ByVal port As String, ByVal baudRate As UInteger) As Integer
    End Function
    ''' <summary>
    ''' Adds the TX, RX, RTS and CTS PIO numbers and a flags byte to the basic UART loopback
    ''' arguments.
    ''' </summary>
    <DllImport(DLL, CharSet:=CharSet.Ansi)> Public Function uetUartLbConfigurableTest(ByVal handle As IntPtr, ByVal port As String, ByVal baudRate As UInteger, ByVal txPio As Byte, ByVal rxPio As Byte, ByVal rtsPio As Byte, ByVal ctsPio As Byte, ByVal flags As Byte) As Integer
    End Function
End Module
