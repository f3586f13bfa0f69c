' Drives a device under test through the native uEnergyTest library. Connect opens a handle over
' the configured transport, and the later native calls pass that handle and log outcomes through
' the reporter. The chip's ID and name are read on first use and cached until Close. The name
' decides whether UCI is used and which ptest firmware matches the chip. LoadPtFirmware checks the
' firmware's target against the chip, prepares the CS cache from the chosen source, loads the
' firmware and reports its version details. ColdReset either reconnects (UCI chips) or reloads
' ptest firmware in reset mode.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
Imports TELDEDOR.HostTools.Common.Transport
Imports TELDEDOR.HostTools.Common.TestControl
Imports TELDEDOR.HostTools.uEnergyTestApp.PTestFwConnectionSettings


Public Class UetEngine
    Implements IDeviceControl

    Private ReadOnly mReporter As IReporter
    Private Const CHIP_SHORT_NAME_LEN As UInteger = 3
    ''' <summary>
    ''' Maps the three-letter prefix of ptest build info to a part name. The constructor fills it
    ''' with two entries, and LoadPtFirmware rejects any prefix not found here.
    ''' </summary>
    Private ReadOnly mChipShortNameToPart As New Dictionary(Of String, String)


    Private mConnected As Boolean
    Private mChipName As String = ""
    ''' <summary>
    ''' Zero means not yet read. GetChipVersion fills it on demand and Close resets it to zero.
    ''' </summary>
    Private mChipVersion As UInt16 = 0
    Private mTransport As ITransport
    ''' <summary>
    ''' IntPtr.Zero while no native connection is open; CloseConnectionHandle puts it back to zero
    ''' after every close.
    ''' </summary>
    Private mConnHandle As IntPtr = IntPtr.Zero
    ''' <summary>
    ''' Set only when ShowPtestFwVersionInfo reads from the chip; the UCI version below is set only
    ''' by ShowFwVersionInfo.
    ''' </summary>
    Private mFirmwareApiVersion As UInt32 = 0
    Private mUciApiVersion As UInt16 = 0


    Public ReadOnly Property Connected() As Boolean Implements IDeviceControl.Connected
        Get
            Return mConnected
        End Get
    End Property

    Public ReadOnly Property ChipName() As String Implements IDeviceControl.ChipName
        Get
            ' Empty means not yet resolved, so the first read after connecting or after Close
            ' queries the chip ID, names the chip and reports both. It needs an open handle, and a
            ' failed ID read throws GetChipVersionError out of this getter.
            If mChipName = "" Then
                Dim lChipVersion As UInt16 = CUShort(GetChipVersion())
                SetChipName(lChipVersion)
                mReporter.Report(IReporter.ReportWindows.Main, String.Format("{0} (Hardware ID 0x{1:X4})", mChipName, lChipVersion))
            End If
            Return mChipName
        End Get
    End Property

    Public ReadOnly Property UseUci As Boolean
        Get
            ' Reading this may trigger the chip-ID query through ChipName. It is True only for
            ' chip IDs whose low byte is 0x36.
            Return (ChipName = "DRANEBEX102x")
        End Get
    End Property

    Public Function GetChipVersion() As Integer
        ' Zero also serves as the not-read marker, so the native query runs on every call until a
        ' nonzero ID has been stored.
        If mChipVersion = 0 Then
            Dim lRes As Integer = uEnergyTest.uetGetChipId(mConnHandle, mChipVersion)
            ' A nonzero native result means failure; it is logged to the Tester window, not Main,
            ' before throwing.
            If lRes <> 0 Then
                mReporter.Report(IReporter.ReportWindows.Tester, "Failed to get chip ID")
                Throw New GetChipVersionError()
            End If
        End If
        Return CInt(mChipVersion)
    End Function

    Public Function Connect() As Boolean Implements IDeviceControl.Connect
        ' Calling Connect while already connected does nothing and returns True.
        If Not mConnected Then
            Dim lResult As Integer = -1
            Dim lPtest As String = Nothing

            mReporter.Report(IReporter.ReportWindows.Main, String.Format("Opening {0}.", mTransport.Port))
            ' mTransport must be set before this. The opened handle is expected back in
            ' mConnHandle, which the failure branch below inspects.
            lResult = uEnergyTest.uetOpen(mTransport.Trans, lPtest, mConnHandle)

            If lResult = 0 Then
                mConnected = True
            Else
                ' A failed open may still leave a handle. In that case its last-error text is
                ' reported and the handle closed, so after any failure mConnHandle is zero and
                ' mConnected stays False.
                If mConnHandle = IntPtr.Zero Then
                    mReporter.Report(IReporter.ReportWindows.Main, "ERROR: Connection failed")
                Else
                    mReporter.Report(IReporter.ReportWindows.Main, String.Format("ERROR: Connection failed ({0})", Marshal.PtrToStringAnsi(uEnergyTest.uetGetLastError(mConnHandle))))
                    CloseConnectionHandle()
                End If
                If mConnHandle <> IntPtr.Zero Then
                    CloseConnectionHandle()
                End If
            End If
        End If
        Return mConnected
    End Function

    ''' <summary>
    ''' This releases the native handle and clears the flag. The cached chip name and version
    ''' stay as they are, while Close clears them too.
    ''' </summary>
    Public Sub Disconnect() Implements IDeviceControl.Disconnect
        ' The handle is closed only when connected, but the flag is cleared either way.
        If mConnected Then
            CloseConnectionHandle()
        End If
        mConnected = False
    End Sub

    Public Property Transport() As ITransport Implements IDeviceControl.Transport
        Get
            Return mTransport
        End Get
        Set(ByVal aValue As ITransport)
            ' Connect reads Port and Trans from this object and PTestFwConnectionSettings casts
            ' it, so set it before using either.
            mTransport = aValue
        End Set
    End Property

    Public Sub Close()
        ' Unlike Disconnect, this clears the cached chip name and ID, so the next ChipName read
        ' queries the chip again. Nothing happens when not connected.
        If mConnected Then
            CloseConnectionHandle()
            mConnected = False
            mChipName = ""
            mChipVersion = 0
            mReporter.Report(IReporter.ReportWindows.Main, "Disconnected")
        End If
    End Sub

    Public ReadOnly Property ConnHandle() As IntPtr
        Get
            Return mConnHandle
        End Get
    End Property

    Public ReadOnly Property FirmwareApiVersion() As UInteger
        Get
            Return mFirmwareApiVersion
        End Get
    End Property

    Public ReadOnly Property UciApiVersion() As UInt16
        Get
            Return mUciApiVersion
        End Get
    End Property

    Public ReadOnly Property PTestFwConnectionSettings() As PTestFwConnectionSettings
        Get
            ' The transport must actually be a PTestFwConnectionSettings, or DirectCast throws
            ' InvalidCastException. Every CS-cache and firmware-load option is read through here.
            Return DirectCast(mTransport, PTestFwConnectionSettings)
        End Get
    End Property

    Public Sub New(ByVal reporter As IReporter)
        mReporter = reporter
        mChipShortNameToPart.Add("rob", "DRANEBEX100x")
        mChipShortNameToPart.Add("bdk", "DRANEBEX101x")
    End Sub

    ''' <summary>
    ''' Fills buildInfo with the ptest firmware build string. The first call offers a 256-character
    ''' buffer. If it fails while length is still nonzero, the capacity is set to the current length
    ''' and the call is retried once, and the retry's result is returned. Used by LoadPtFirmware for
    ''' the target check and by ShowPtestFwVersionInfo.
    ''' </summary>
    Private Function GetPtBuildInfo(ByRef buildInfo As Text.StringBuilder, ByVal ptestFileName As String) As Integer ' source is either the chip or ptest fw file, depending on ptestFileName
        ' retrieve build info. String size is less than max 256 bytes, but we don't know the true length until we retrieve it
        Dim length As UInt16 = 256
        buildInfo.Capacity = length
        Dim result As Integer = uEnergyTest.uetGetPtFwBuildInfo(mConnHandle, ptestFileName, length, buildInfo)
        If result <> 0 And length > 0 Then
            buildInfo.Capacity = length
            result = uEnergyTest.uetGetPtFwBuildInfo(mConnHandle, ptestFileName, length, buildInfo)
        End If
        Return result
    End Function

    ''' <summary>
    ''' Uses the same one-retry pattern as GetPtBuildInfo, but for the firmware currently on the
    ''' chip; used by ShowFwVersionInfo.
    ''' </summary>
    Private Function GetBuildInfo(ByRef buildInfo As Text.StringBuilder) As Integer ' read from chip
        ' retrieve build info. String size is less than max 256 bytes, but we don't know the true length until we retrieve it
        Dim length As UInt16 = 256
        buildInfo.Capacity = length
        Dim result As Integer = uEnergyTest.uetGetFwBuildInfo(mConnHandle, length, buildInfo)
        If result <> 0 And length > 0 Then
            buildInfo.Capacity = length
            result = uEnergyTest.uetGetFwBuildInfo(mConnHandle, length, buildInfo)
        End If
        Return result
    End Function


    ''' <summary>
    ''' Prepares the native CS cache before a ptest firmware load as a chain in which each stage
    ''' runs only if the previous one left res at 0. The stages are OTAU App CS, optional SPI flash
    ''' PIO overrides, cache contents from chip NVM or a file, then a version report. With
    ''' DeviceConfigSource PTEST every stage is skipped and 0 is returned. The first nonzero native
    ''' result is reported and returned.
    ''' </summary>
    Private Function InitialiseCsCache() As Integer
        Dim res As Integer = 0

        ' With OtauAppCsOption DISABLED neither native call runs, res stays 0 and nothing is
        ' reported. APP_OFFSET passes version 0 with the offset, while DRANEBEX_VER passes the
        ' version with offset 0.
        If Me.PTestFwConnectionSettings.DeviceConfigSource <> CsSource_t.PTEST Then
            ' non-PTEST CS. OTAU config settings need to be added to CSRD in all cases
            If Me.PTestFwConnectionSettings.OtauAppCsOption = OtauAppCsOption_t.APP_OFFSET Then
                ' add Dfu App CS with specified offset
                res = uEnergyTest.uetCsCacheOtauApp(mConnHandle, 0, Me.PTestFwConnectionSettings.OtauAppOffsetBytes)
            ElseIf Me.PTestFwConnectionSettings.OtauAppCsOption = OtauAppCsOption_t.DRANEBEX_VER Then
                ' add Dfu App CS with specified DRANEBEX-only version number
                res = uEnergyTest.uetCsCacheOtauApp(mConnHandle, Me.PTestFwConnectionSettings.OtauDranebexVersion, 0)
            End If

            ' check success
            If res <> 0 Then
                mReporter.Report(IReporter.ReportWindows.Main, String.Format("ERROR: Failed to set OTAU App CS ({0})", Marshal.PtrToStringAnsi(uEnergyTest.uetGetLastError(mConnHandle))))
            Else
                If Me.PTestFwConnectionSettings.OtauAppCsOption <> OtauAppCsOption_t.DISABLED Then
                    mReporter.Report(IReporter.ReportWindows.Main, String.Format("  Using OTAU App CS"))
                End If
            End If
        End If

        ' Overrides apply only when all of these hold: earlier stages succeeded, CS comes from
        ' chip NVM, that NVM is SPI flash, OTAU App CS is enabled and default flash PIOs are
        ' turned off. The third argument is always 0.
        If res = 0 AndAlso Me.PTestFwConnectionSettings.DeviceConfigSource = CsSource_t.CHIP_NVM AndAlso Me.PTestFwConnectionSettings.DeviceNvmType = NvmType_t.SPI_FLASH AndAlso Me.PTestFwConnectionSettings.OtauAppCsOption <> OtauAppCsOption_t.DISABLED AndAlso Not Me.PTestFwConnectionSettings.UseDefaultFlashPios Then
            res = uEnergyTest.uetNvmSetSFlashPios(mConnHandle, PTestFwConnectionSettings.FlashClockPio, PTestFwConnectionSettings.FlashMisoPio, 0)

            ' check success
            If res <> 0 Then
                mReporter.Report(IReporter.ReportWindows.Main, String.Format("ERROR: Failed to set flash PIOs ({0})", Marshal.PtrToStringAnsi(uEnergyTest.uetGetLastError(mConnHandle))))
            Else
                mReporter.Report(IReporter.ReportWindows.Main, String.Format("  Using flash PIO overrides: CLOCK={0}, MISO={1}", PTestFwConnectionSettings.FlashClockPio, PTestFwConnectionSettings.FlashMisoPio))
            End If
        End If

        If res = 0 Then
            ' A source that is neither CHIP_NVM nor FILE loads nothing here. For chip NVM the NVM
            ' type is passed as its byte value together with flag 1.
            If Me.PTestFwConnectionSettings.DeviceConfigSource = CsSource_t.CHIP_NVM Then
                ' load CS (+ DFU CSRD) from a specified type of device memory
                res = uEnergyTest.uetCsCacheReadFromChip(mConnHandle, CByte(PTestFwConnectionSettings.DeviceNvmType), 1)
                If res <> 0 Then
                    mReporter.Report(IReporter.ReportWindows.Main, String.Format("ERROR: CS Read from chip failed ({0})", Marshal.PtrToStringAnsi(uEnergyTest.uetGetLastError(mConnHandle))))
                End If
            ElseIf Me.PTestFwConnectionSettings.DeviceConfigSource = CsSource_t.FILE Then
                ' load cached CS from the specified file
                res = uEnergyTest.uetCsCacheReadFromFile(mConnHandle, PTestFwConnectionSettings.CsSourceFile)
                If res <> 0 Then
                    mReporter.Report(IReporter.ReportWindows.Main, String.Format("ERROR: CS Read from file failed ({0})", Marshal.PtrToStringAnsi(uEnergyTest.uetGetLastError(mConnHandle))))
                End If
            End If
        End If

        ' report contents for user-provided CS data
        Dim lVersion As UInt16 = 0
        ' A failed version read makes the whole function return that failure, even though the
        ' cache itself was loaded.
        If (res = 0) And (Me.PTestFwConnectionSettings.DeviceConfigSource <> CsSource_t.PTEST) Then
            ' for ptest, we cannot get the version until it has loaded
            res = uEnergyTest.uetCsCacheGetVersion(mConnHandle, lVersion)
            If res = 0 Then
                mReporter.Report(IReporter.ReportWindows.Main, String.Format("  CS Source Version ID = {0} (0x{0:X4})", lVersion))
            Else
                mReporter.Report(IReporter.ReportWindows.Main, String.Format("ERROR: Failed to read CS Source version ID ({0})", Marshal.PtrToStringAnsi(uEnergyTest.uetGetLastError(mConnHandle))))
            End If
        End If

        Return res
    End Function

    ''' <summary>
    ''' Reports build ID, build info and CS version for the named ptest file, or for the firmware
    ''' now on the chip when the name is Nothing or empty. Only the chip case also reads the API
    ''' version into mFirmwareApiVersion. Each query runs even if earlier ones failed, and the
    ''' result is -1 if any failed, else 0.
    ''' </summary>
    Private Function ShowPtestFwVersionInfo(ByVal ptestFileName As String) As Integer ' source is either the chip or ptest fw file, depending on ptestFileName
        ' report fw version information
        Dim buildId As UInt16
        Dim buildInfo As Text.StringBuilder
        Dim csVersion As UInt16
        Dim thisRes As Integer
        Dim firmwareErrors As Boolean = False

        ' Report build ID
        thisRes = uEnergyTest.uetGetPtFwBuildId(mConnHandle, ptestFileName, buildId)
        If thisRes = 0 Then
            mReporter.Report(IReporter.ReportWindows.Main, String.Format("  Build ID = {0} (0x{0:X4})", buildId))
        Else
            firmwareErrors = True
            mReporter.Report(IReporter.ReportWindows.Main, String.Format("ERROR: Failed to read firmware build ID ({0})", Marshal.PtrToStringAnsi(uEnergyTest.uetGetLastError(mConnHandle))))
        End If

        ' Report build info
        buildInfo = New Text.StringBuilder
        thisRes = Me.GetPtBuildInfo(buildInfo, ptestFileName)
        If thisRes = 0 Then
            ' Inserts the label once at the front of the returned text.
            buildInfo.Insert(0, "  Build Info = ", 1)
            mReporter.Report(IReporter.ReportWindows.Main, buildInfo.ToString)
        Else
            firmwareErrors = True
            mReporter.Report(IReporter.ReportWindows.Main, String.Format("ERROR: Failed to read firmware build info ({0})", Marshal.PtrToStringAnsi(uEnergyTest.uetGetLastError(mConnHandle))))
        End If

        ' report CS version
        thisRes = uEnergyTest.uetGetPtFwCsVersion(mConnHandle, ptestFileName, csVersion)
        If thisRes = 0 Then
            mReporter.Report(IReporter.ReportWindows.Main, String.Format("  CS Version ID = {0} (0x{0:X4})", csVersion))
        Else
            firmwareErrors = True
            mReporter.Report(IReporter.ReportWindows.Main, String.Format("ERROR: Failed to read CS version ID ({0})", Marshal.PtrToStringAnsi(uEnergyTest.uetGetLastError(mConnHandle))))
        End If

        ' report API version
        If (ptestFileName = Nothing Or ptestFileName = "") Then ' just report chip API version
            thisRes = uEnergyTest.uetGetPtFwApiVersion(mConnHandle, mFirmwareApiVersion)
            If thisRes = 0 Then
                mReporter.Report(IReporter.ReportWindows.Main, String.Format("  API Version = 0x{0:X8}", mFirmwareApiVersion))
            Else
                firmwareErrors = True
                mReporter.Report(IReporter.ReportWindows.Main, String.Format("ERROR: Failed to read firmware API version ({0})", Marshal.PtrToStringAnsi(uEnergyTest.uetGetLastError(mConnHandle))))
            End If
        End If

        ' Each step overwrites thisRes, so this flag keeps an earlier failure from being hidden by
        ' a later success.
        If firmwareErrors Then
            thisRes = -1
        End If

        Return thisRes
    End Function

    ''' <summary>
    ''' Reports the chip firmware's build ID, build info and UCI API version, storing the last in
    ''' mUciApiVersion. Like ShowPtestFwVersionInfo, it runs every query and returns -1 if any
    ''' failed, else 0.
    ''' </summary>
    Public Function ShowFwVersionInfo() As Integer
        ' report fw version information
        Dim buildId As UInt16
        Dim buildInfo As Text.StringBuilder
        Dim thisRes As Integer
        Dim firmwareErrors As Boolean = False

        ' Report build ID
        thisRes = uEnergyTest.uetGetFwBuildId(mConnHandle, buildId)
        If thisRes = 0 Then
            mReporter.Report(IReporter.ReportWindows.Main, String.Format("  Build ID = {0} (0x{0:X4})", buildId))
        Else
            firmwareErrors = True
            mReporter.Report(IReporter.ReportWindows.Main, String.Format("ERROR: Failed to read firmware build ID ({0})", Marshal.PtrToStringAnsi(uEnergyTest.uetGetLastError(mConnHandle))))
        End If


        ' Report build info
        buildInfo = New Text.StringBuilder
        thisRes = Me.GetBuildInfo(buildInfo)
        If thisRes = 0 Then
            buildInfo.Insert(0, "  Build Info = ", 1)
            mReporter.Report(IReporter.ReportWindows.Main, buildInfo.ToString)
        Else
            firmwareErrors = True
            mReporter.Report(IReporter.ReportWindows.Main, String.Format("ERROR: Failed to read firmware build info ({0})", Marshal.PtrToStringAnsi(uEnergyTest.uetGetLastError(mConnHandle))))
        End If


        thisRes = uEnergyTest.uetGetUciVersion(mConnHandle, mUciApiVersion)
        If thisRes = 0 Then
            mReporter.Report(IReporter.ReportWindows.Main, String.Format("  UCI API Version = 0x{0:X4}", mUciApiVersion))
        Else
            firmwareErrors = True
            mReporter.Report(IReporter.ReportWindows.Main, String.Format("ERROR: Failed to read UCI API version ({0})", Marshal.PtrToStringAnsi(uEnergyTest.uetGetLastError(mConnHandle))))
        End If

        If firmwareErrors Then
            thisRes = -1
        End If

        Return thisRes
    End Function

    ''' <summary>
    ''' Returns 0 on success. It first checks the firmware's target prefix against the detected
    ''' chip, then prepares the CS cache, loads the firmware and reports versions. With
    ''' useResetMode, which ColdReset passes, both cache preparation and the version reports after
    ''' loading are skipped.
    ''' </summary>
    Public Function LoadPtFirmware(Optional ByVal useResetMode As Boolean = False) As Integer ' Ptest flashed on chip is used if Nothing or "" is passed in PTestFwConnectionSettings.PtestFirmwareFile
        Dim thisRes As Integer = 0
        Dim buildInfo As New Text.StringBuilder
        Dim cacheLoadType As Byte

        thisRes = Me.GetPtBuildInfo(buildInfo, Me.PTestFwConnectionSettings.PtestFirmwareFile)
        If thisRes = 0 Then
            ' The first three characters of the build info name the target part. For example,
            ' build info starting with "bdk" maps to DRANEBEX101x.
            Dim chipShortName As String = buildInfo.ToString(0, 3)
            ' An unknown prefix fails outright. A known prefix for a different part asks the user
            ' through a modal Yes/No box, and only Yes continues.
            If (Not mChipShortNameToPart.ContainsKey(chipShortName)) Then
                mReporter.Report(IReporter.ReportWindows.Main, String.Format("ERROR: ptest firmware build information indicates unsupported target type ({0})", chipShortName))
                thisRes = -1
            Else
                Dim expectedChipName As String = mChipShortNameToPart(chipShortName)
                ' ChipName may query the chip here if the name is not cached yet.
                If (expectedChipName <> ChipName) Then
                    Dim response As DialogResult
                    Dim warningText As String = String.Format("Warning: ptest firmware is for {0}, detected chip is {1}.", expectedChipName, ChipName)
                    response = MessageBox.Show(warningText + " Continue?", "Warning", MessageBoxButtons.YesNo, MessageBoxIcon.Warning)
                    mReporter.Report(IReporter.ReportWindows.Main, warningText)
                    If response <> DialogResult.Yes Then
                        thisRes = -1
                    End If
                End If
            End If
        Else
            mReporter.Report(IReporter.ReportWindows.Main, String.Format("ERROR: Failed to read firmware information ({0})", Marshal.PtrToStringAnsi(uEnergyTest.uetGetLastError(mConnHandle))))
        End If

        If thisRes = 0 Then
            If Me.PTestFwConnectionSettings.DeviceConfigSource <> CsSource_t.PTEST Then
                ' PTEST doesn't support cache loading when it loads - so load what we have
                cacheLoadType = 1
            Else
                cacheLoadType = 0
            End If

            If useResetMode Then
                thisRes = 0 'cache has already been loaded
            Else
                thisRes = InitialiseCsCache()
            End If
        End If

        If thisRes = 0 Then
            ' cacheLoadType is always assigned by this point, because it is set whenever thisRes
            ' was 0 after the target check.
            thisRes = uEnergyTest.uetLoadPtFirmware(mConnHandle, Me.PTestFwConnectionSettings.PtestFirmwareFile, cacheLoadType)
            If thisRes <> 0 Then
                mReporter.Report(IReporter.ReportWindows.Main, String.Format("ERROR: Firmware load failed ({0})", Marshal.PtrToStringAnsi(uEnergyTest.uetGetLastError(mConnHandle))))
                ' On a failed load, the file's own version details are reported only if the file
                ' exists and not in reset mode. The load's error code is still what gets returned.
                If IO.File.Exists(Me.PTestFwConnectionSettings.PtestFirmwareFile) AndAlso Not useResetMode Then
                    ShowPtestFwVersionInfo(Me.PTestFwConnectionSettings.PtestFirmwareFile)
                End If
            Else
                mReporter.Report(IReporter.ReportWindows.Main, "ptest firmware loaded")
                If Not useResetMode Then  ' Report the version that we just loaded
                    ' The result now comes from the version queries, so a successful load still
                    ' returns -1 if any of them fails.
                    thisRes = ShowPtestFwVersionInfo(Nothing)
                End If
            End If
        End If

        Return thisRes
    End Function


    ''' <summary>
    ''' Always leaves mConnHandle at zero; callers clear mConnected themselves.
    ''' </summary>
    Private Sub CloseConnectionHandle()
        uEnergyTest.uetClose(mConnHandle)
        mConnHandle = IntPtr.Zero
    End Sub

    ''' <summary>
    ''' Splits the chip ID into a family byte (low) and a revision byte (high). For example,
    ''' 0x412B gives family 0x2B and revision 0x41, so the name is DRANEBEX101x. 0x302B gives
    ''' DRANEBEX100x, and any ID with low byte 0x36 gives DRANEBEX102x. Any other family gives
    ''' "Unknown", which then fails every short-name match in LoadPtFirmware.
    ''' </summary>
    Private Sub SetChipName(ByRef chipId As UInt16)
        Dim family As Byte = CByte(chipId And &HFF)
        Select Case family
            Case &H2B
                Dim revision As Byte = CByte((chipId And &HFF00) >> 8)
                If (revision >= &H41) Then
                    mChipName = "DRANEBEX101x"
                Else
                    mChipName = "DRANEBEX100x"
                End If
            Case &H36
                mChipName = "DRANEBEX102x"
            Case Else
                mChipName = "Unknown"
        End Select
    End Sub

    ''' <summary>
    ''' Returns 0 on success, -20 if the UCI reconnect fails, or otherwise the LoadPtFirmware
    ''' result. On any failure the engine ends up disconnected.
    ''' </summary>
    Public Function ColdReset() As Integer
        Dim thisRes As Integer = 0

        ' cold reset the chip using current transport connection
        If UseUci Then
            ' Close clears the cached ID and name, so the GetChipVersion call below reads a fresh
            ' ID through the new handle.
            Close()
            If Not Connect() Then
                thisRes = -20
            Else
                SetChipName(CUShort(GetChipVersion()))
            End If
        Else
            ' Run the ptest file, request a cold reset at same time. The device will return to HCI mode here.
            thisRes = LoadPtFirmware(True)
            If thisRes <> 0 Then
                Close()
            End If
        End If

        Return thisRes
    End Function

End Class
