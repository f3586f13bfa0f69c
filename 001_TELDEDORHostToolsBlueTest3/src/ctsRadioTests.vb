' Wraps each radio test command as a test object that the shared test framework can list, validate
' and run. Each constructor registers the test's ID and display name with its base class and
' appends TestParameter entries in a fixed order. PerformTest then reads those entries back by
' index and passes them, with TestEngine.truetest_handle, to the matching TestEngine.radiotest
' call, returning that call's status unchanged. The RX data and bit-error families add a
' PerformContinuousTest that polls the engine for statistics and formats them for the reporter. A
' few tests also override GetExecuteValidity with a flag worked out once in the constructor.
Imports TELDEDOR.HostTools.Common.TestControl
Imports TELDEDOR.HostTools.Common.Transport
Imports System.Drawing

''------------------------------------------------------------------------------
''FILENAME:         ctsRadioTests.vb
'' DESCRIPTION:    Esasy radio test
''
'' NOTES:
''------------------------------------------------------------------------------

#Region "rxData1Test class"
''------------------------------------------------------------------------------
'' CLASS:        rxData1Test
''
'' METHODS:
'' Public Function PerformTest() As Integer
''------------------------------------------------------------------------------


Public MustInherit Class rxDataTest
    Inherits ctsRadioTest



    ''' <summary>
    ''' Base for the RX data tests. Subclasses pass their own ID and name, then append their
    ''' parameters once this returns, so every rxDataTest has mRequiresHq set before any parameter
    ''' is added.
    ''' </summary>
    Public Sub New(ByVal id As Integer, ByVal name As String)
        MyBase.New(id, name)
        mRequiresHq = True ' Requires HQ to be running
    End Sub
    ''' <summary>
    ''' Polls the engine once for receive statistics and reports them. The engine's status comes
    ''' back unchanged whether or not anything was reported, so the caller decides whether to keep
    ''' polling.
    ''' </summary>
    Public Overrides Function PerformContinuousTest() As Integer
        Dim reportStr As String
        Dim retVal As Integer

        ' The engine fills dataArrayUS in place. 1000 is passed through as given and nothing here
        ' interprets it.
        retVal = TestEngine.hqGetRxdata(TestEngine.truetest_handle, _
                                         1000, _
                                         dataArrayUS)
        ' Only status 1 is treated as a filled buffer; any other code skips reporting so stale
        ' array contents are never printed.
        If retVal = 1 Then
            ' Uses only the first five entries of dataArrayUS, in order: the three packet counts
            ' and then the two RSSI values, joined by a comma.
            reportStr = String.Format("RXPKTSTATS: NP: {0}, NGP: {1}, NCP: {2}, RSSI: {3},{4}.", dataArrayUS(0), dataArrayUS(1), dataArrayUS(2), dataArrayUS(3), dataArrayUS(4))
            mReporter.Report(IReporter.ReportWindows.Bluetest, reportStr)
        End If
        Return retVal
    End Function
End Class

''' <summary>
''' Receive-data test tuned by an LO frequency in MHz, with continuous statistics polling inherited
''' from rxDataTest.
''' </summary>
Public Class rxData1Test
    'LO, RF Port, Attenuation
    Inherits rxDataTest

    Public Sub New()
        MyBase.new(Test.TestIDs.RADIOTEST_RXDATA1, "RXDATA1")
        ' The order of these Add calls fixes the indices PerformTest uses: 0 is LO frequency, 1 is
        ' hi-side, 2 is RX attenuation.
        Parameters.Add(New TestParameter("LO Freq. (MHz)", DEFAULT_LO_FREQ, TestParameter.eDataType.TYPE_UINT))
        Parameters.Add(New TestParameter("hi-side", 0, TestParameter.eDataType.TYPE_UBYTE))
        Parameters.Add(New TestParameter("RX Attenuation", 0, TestParameter.eDataType.TYPE_UINT))
    End Sub
    Public Overrides Function PerformTest() As Integer

        ' Sets the function's return value to the engine status by assigning to the function name.
        ' The three parameter values go to the engine in list order.
        PerformTest = TestEngine.radiotestRxdata1(TestEngine.truetest_handle, Parameters(0).Value, Parameters(1).Value, Parameters(2).Value)

    End Function

End Class
#End Region

#Region "rxData2Test class"
''------------------------------------------------------------------------------
'' CLASS:        rxData2Test
''
'' METHODS:
'' Public Function PerformTest() As Integer
''------------------------------------------------------------------------------

Public Class rxData2Test
    Inherits rxDataTest
    'CountryCode, RF Port, Attenuation
    Public Sub New()
        ' Same layout as rxData1Test except that index 0 holds a country code instead of an LO
        ' frequency, and the engine call is radiotestRxdata2.
        MyBase.new(Test.TestIDs.RADIOTEST_RXDATA2, "RXDATA2")
        Parameters.Add(New TestParameter("Country Code", 0, TestParameter.eDataType.TYPE_UINT))
        Parameters.Add(New TestParameter("hi-side", 0, TestParameter.eDataType.TYPE_UBYTE))
        Parameters.Add(New TestParameter("RX Attenuation", 0, TestParameter.eDataType.TYPE_UINT))
    End Sub

    Public Overrides Function PerformTest() As Integer
        PerformTest = TestEngine.radiotestRxdata2(TestEngine.truetest_handle, Parameters(0).Value, Parameters(1).Value, Parameters(2).Value)
    End Function

End Class
#End Region

#Region "BER1Test class"
''------------------------------------------------------------------------------
'' CLASS:        BER1Test
''
'' METHODS:
'' Public Function PerformTest() As Integer
''------------------------------------------------------------------------------
Public MustInherit Class BERTest
    Inherits ctsRadioTest      'add inheriting class if applicable


    ''' <summary>
    ''' Base for the bit-error tests. As with rxDataTest, mRequiresHq is set here so every subclass
    ''' inherits it before adding parameters.
    ''' </summary>
    Public Sub New(ByVal id As Integer, ByVal name As String)
        MyBase.New(id, name)
        mRequiresHq = True ' Requires HQ to be running
    End Sub
    ''' <summary>
    ''' Row counter for the compact Results display, kept per instance. It starts at 0, so the first
    ''' compact report clears the window and writes a header. Only the compact path changes it.
    ''' </summary>
    Dim BERCount As Integer
    ''' <summary>
    ''' Polls bit-error statistics and shows them in one of two layouts, chosen by which report
    ''' window is currently active. The engine status is returned unchanged in both cases.
    ''' </summary>
    Public Overrides Function PerformContinuousTest() As Integer
        Dim retVal As Integer
        Dim reportStr As String

        ' The engine fills dataArrayUI with at least nine counters, indices 0 to 8, which both
        ' layouts below read.
        retVal = TestEngine.hqGetBer(TestEngine.truetest_handle, 1000, _
                           dataArrayUI)

        If retVal = 1 Then
            ' With the IReporter.ReportWindows.Bluetest window active, each poll writes nine
            ' labelled lines and a separator, so successive polls stack as blocks. Otherwise each
            ' poll is condensed into one table row in the Results window.
            If mReporter.ActiveReportWindow = IReporter.ReportWindows.Bluetest Then
                mReporter.Report(IReporter.ReportWindows.Bluetest, "Bits received                    " & Format(dataArrayUI(0), "D"))
                mReporter.Report(IReporter.ReportWindows.Bluetest, "Bits in error                       " & Format(dataArrayUI(1), "D"))
                mReporter.Report(IReporter.ReportWindows.Bluetest, "Access code bit errors     " & Format(dataArrayUI(2), "D"))
                mReporter.Report(IReporter.ReportWindows.Bluetest, "Packets received             " & Format(dataArrayUI(3), "D"))
                mReporter.Report(IReporter.ReportWindows.Bluetest, "Packets expected            " & Format(dataArrayUI(4), "D"))
                mReporter.Report(IReporter.ReportWindows.Bluetest, "Packets w/ header error  " & Format(dataArrayUI(5), "D"))
                mReporter.Report(IReporter.ReportWindows.Bluetest, "Packets w/ CRC error      " & Format(dataArrayUI(6), "D"))
                mReporter.Report(IReporter.ReportWindows.Bluetest, "Packets w/ uncorr errors " & Format(dataArrayUI(7), "D"))
                mReporter.Report(IReporter.ReportWindows.Bluetest, "Sync timeouts                  " & Format(dataArrayUI(8), "D"))
                mReporter.Report(IReporter.ReportWindows.Bluetest, "==================================")

            Else
                Dim BER As Double

                ' Percentage of received bits that were in error: 25 errored bits out of 10000
                ' received gives 0.25. With no bits received yet it is 0.
                If dataArrayUI(0) <> 0 Then
                    ' The "/" operator yields a Double, so the percentage keeps its fraction
                    ' instead of being truncated.
                    BER = dataArrayUI(1) * 100 / dataArrayUI(0)
                End If
                ' A fresh page starts when the counter is 0: the Results window is cleared and the
                ' column header is rewritten. The header's columns follow the append order below.
                If BERCount = 0 Then
                    mReporter.Clear(IReporter.ReportWindows.Results)
                    mReporter.Report(IReporter.ReportWindows.Results, "%BER  #Bit    #ACErr  #RPkt   #EPkt   #Hdr    #CRC    #Uncorr #Sync")
                End If
                ' Left-aligned in a 6-character field with fixed-point format. 0.25 becomes "0.25"
                ' followed by two spaces, keeping the following columns lined up under the header.
                reportStr = String.Format("{0,-6:f}", BER)
                ' Each counter is left-aligned in an 8-character field. Index 1, the errored-bit
                ' count, has no column of its own and only appears through %BER.
                reportStr = reportStr & String.Format("{0,-8:d}", dataArrayUI(0))
                reportStr = reportStr & String.Format("{0,-8:d}", dataArrayUI(2))
                reportStr = reportStr & String.Format("{0,-8:d}", dataArrayUI(3))
                reportStr = reportStr & String.Format("{0,-8:d}", dataArrayUI(4))
                reportStr = reportStr & String.Format("{0,-8:d}", dataArrayUI(5))
                reportStr = reportStr & String.Format("{0,-8:d}", dataArrayUI(6))
                reportStr = reportStr & String.Format("{0,-8:d}", dataArrayUI(7))
                reportStr = reportStr & String.Format("{0,-8:d}", dataArrayUI(8))
                mReporter.Report(IReporter.ReportWindows.Results, reportStr)
                ' Advances only after a row is written, so polls with a status other than 1 or
                ' shown in the labelled layout do not use up page rows.
                BERCount = BERCount + 1
                ' Wraps after 14 rows. The 15th compact poll sees 0 again, clears the window and
                ' reprints the header, so the table never grows past one header and 14 rows.
                If BERCount = 14 Then
                    BERCount = 0
                End If
            End If
        End If


        Return retVal

    End Function
End Class


''' <summary>
''' Bit-error test tuned by LO frequency. It inherits the continuous statistics display from
''' BERTest.
''' </summary>
Public Class BER1Test
    'LO, RF Port, Attenuation, Sample Size
    Inherits BERTest

    Public Sub New()
        MyBase.New(Test.TestIDs.RADIOTEST_BER1, "BIT ERR1")
        Parameters.Add(New TestParameter("LO Freq. (MHz)", DEFAULT_LO_FREQ, TestParameter.eDataType.TYPE_UINT))
        Parameters.Add(New TestParameter("hi-side", 0, TestParameter.eDataType.TYPE_UBYTE))
        Parameters.Add(New TestParameter("RX Attenuation", 0, TestParameter.eDataType.TYPE_UINT))
        ' Sample Size sits at index 3, after the three tuning parameters, and is passed as the
        ' engine call's last argument.
        Parameters.Add(New TestParameter("Sample Size", 10000, TestParameter.eDataType.TYPE_UINT))
    End Sub

    ''' <summary>
    ''' Passes indices 0 to 3 in order: LO frequency, hi-side, RX attenuation, sample size.
    ''' </summary>
    Public Overrides Function PerformTest() As Integer
        Return TestEngine.radiotestBer1(TestEngine.truetest_handle, Parameters(0).Value, _
            Parameters(1).Value, Parameters(2).Value, Parameters(3).Value)

    End Function

End Class
#End Region

#Region "BER2Test class"
''------------------------------------------------------------------------------
'' CLASS:        BER2Test
''
'' METHODS:
'' Public Function PerformTest() As Integer
''------------------------------------------------------------------------------
Public Class BER2Test
    Inherits BERTest
    'CountryCode, RF Port, Attenuation, Sample Size

    Public Sub New()
        ' Same layout as BER1Test with a country code at index 0, sent through radiotestBer2.
        MyBase.New(Test.TestIDs.RADIOTEST_BER2, "BIT ERR2")
        Parameters.Add(New TestParameter("Country Code", 0, TestParameter.eDataType.TYPE_UINT))
        Parameters.Add(New TestParameter("hi-side", 0, TestParameter.eDataType.TYPE_UBYTE))
        Parameters.Add(New TestParameter("RX Attenuation", 0, TestParameter.eDataType.TYPE_UINT))
        Parameters.Add(New TestParameter("Sample Size", 10000, TestParameter.eDataType.TYPE_UINT))
    End Sub

    Public Overrides Function PerformTest() As Integer
        Return TestEngine.radiotestBer2(TestEngine.truetest_handle, _
            Parameters(0).Value, _
            Parameters(1).Value, _
            Parameters(2).Value, _
            Parameters(3).Value)
    End Function

End Class
#End Region

#Region "BERLoopBackTest class"


''' <summary>
''' Bit-error test run in loopback, sharing BERTest's continuous display. Its parameters are LO
''' frequency at 0, Power at 1 and Sample Size at 2.
''' </summary>
Public Class BERLoopBackTest
    Inherits BERTest
    Public Sub New()
        MyBase.New(Test.TestIDs.RADIOTEST_BER_LOOP_BACK, "BER LOOP BACK")
        Parameters.Add(New TestParameter("LO Freq. (MHz)", DEFAULT_LO_FREQ, TestParameter.eDataType.TYPE_UINT))
        Parameters.Add(New TestParameter("Power (Ext,Int)", DEFAULT_POWER, TestParameter.eDataType.TYPE_ULONG))
        Parameters.Add(New TestParameter("Sample Size", 10000, TestParameter.eDataType.TYPE_UINT))
    End Sub

    ''--------------------------------------------------------------------------
    '' SUBROUTINE:    PerformTest
    '' DESCRIPTION:   Performs this radio test.
    ''
    '' INPUTS:         None
    ''------------------------------------------------------------------------------
    Public Overrides Function PerformTest() As Integer
        ' Parameters(1) is not read here. The two power arguments come from intPA(1) and extPA(1),
        ' and Sample Size is read from index 2, not 1.
        Return TestEngine.radiotestBerLoopback(TestEngine.truetest_handle, Parameters(0).Value, intPA(1), extPA(1), Parameters(2).Value)
    End Function

End Class
#End Region

#Region "loopBackTest class"
''------------------------------------------------------------------------------
'' CLASS:        loopBackTest
''
'' METHODS:
'' Public Function PerformTest() As Integer
''------------------------------------------------------------------------------


Public Class loopBackTest     ' BT HCI
    Inherits radioTest

    ''' <summary>
    ''' Loopback test without bit-error statistics. It derives from radioTest, so it has no
    ''' PerformContinuousTest from this file.
    ''' </summary>
    Public Sub New()
        MyBase.New(Test.TestIDs.RADIOTEST_LOOP_BACK, "LOOP BACK")
        Parameters.Add(New TestParameter("LO Freq. (MHz)", DEFAULT_LO_FREQ, TestParameter.eDataType.TYPE_UINT))
        Parameters.Add(New TestParameter("Power (Ext,Int)", DEFAULT_POWER, TestParameter.eDataType.TYPE_ULONG))
    End Sub

    Public Overrides Function PerformTest() As Integer
        ' As in BERLoopBackTest, the power arguments are intPA(1) and extPA(1) rather than the
        ' Power parameter at index 1.
        Return TestEngine.radiotestLoopback(TestEngine.truetest_handle, _
            Parameters(0).Value, intPA(1), extPA(1))
    End Function

End Class
#End Region

#Region "cfgFreqTest class"
''------------------------------------------------------------------------------
'' CLASS:        cfgFreqTest
''
'' METHODS:
'' Public Function PerformTest() As Integer
''------------------------------------------------------------------------------


Public Class cfgFreqTest
    Inherits radioTest       'add inheriting class if applicable

    ''' <summary>
    ''' Sets the TX/RX and loopback intervals in microseconds and a report interval in seconds.
    ''' </summary>
    Public Sub New()
        MyBase.New(Test.TestIDs.RADIOTEST_CFG_FREQ, "CFG FREQ")
        Parameters.Add(New TestParameter("TX/RX Int (us)", 1250, TestParameter.eDataType.TYPE_UINT))
        Parameters.Add(New TestParameter("Loopback (us)", 1875, TestParameter.eDataType.TYPE_UINT))
        ' The seconds-based counterpart of cfgFreqMsTest's report interval. The defaults match: 1
        ' s here and 1000 ms there.
        Parameters.Add(New TestParameter("Report Int (s)", 1, TestParameter.eDataType.TYPE_UINT))
    End Sub

    Public Overrides Function PerformTest() As Integer
        Return TestEngine.radiotestCfgFreq(TestEngine.truetest_handle, _
            Parameters(0).Value, Parameters(1).Value, Parameters(2).Value)
    End Function

End Class
#End Region

#Region "cfgFreqMsTest class"
''------------------------------------------------------------------------------
'' CLASS:        cfgFreqMsTest
''
'' METHODS:
'' Public Function PerformTest() As Integer
''------------------------------------------------------------------------------

Public Class cfgFreqMsTest
    Inherits radioTest       'add inheriting class if applicable

    Public Sub New()
        ' Same as cfgFreqTest except the report interval is in milliseconds and the engine call is
        ' radiotestCfgFreqMs.
        MyBase.New(Test.TestIDs.RADIOTEST_CFG_FREQ_MS, "CFG FREQ MS")
        Parameters.Add(New TestParameter("TX/RX Int (us)", 1250, TestParameter.eDataType.TYPE_UINT))
        Parameters.Add(New TestParameter("Loopback (us)", 1875, TestParameter.eDataType.TYPE_UINT))
        Parameters.Add(New TestParameter("Report Int (ms)", 1000, TestParameter.eDataType.TYPE_UINT))
    End Sub

    Public Overrides Function PerformTest() As Integer

        Return TestEngine.radiotestCfgFreqMs(TestEngine.truetest_handle, _
            Parameters(0).Value, Parameters(1).Value, Parameters(2).Value)

    End Function

End Class
#End Region

#Region "cfgPktTest class"
''------------------------------------------------------------------------------
'' CLASS:        cfgPktTest
''
'' METHODS:
'' Public Function PerformTest() As Integer
''------------------------------------------------------------------------------


Public Class cfgPktTest
    Inherits radioTest    'add inheriting class if applicable

    ''' <summary>
    ''' Configures packet type and size for later tests. The two values are passed to the engine in
    ''' list order.
    ''' </summary>
    Public Sub New()
        MyBase.New(Test.TestIDs.RADIOTEST_CFG_PKT, "CFG PKT")
        Parameters.Add(New TestParameter("Packet Type", 4, TestParameter.eDataType.TYPE_UINT))
        Parameters.Add(New TestParameter("Packet Size", 27, TestParameter.eDataType.TYPE_UINT))
    End Sub

    Public Overrides Function PerformTest() As Integer
        Return TestEngine.radiotestCfgPkt(TestEngine.truetest_handle, _
            Parameters(0).Value, Parameters(1).Value)
    End Function

End Class
#End Region

#Region "cfgBERTest class"
''------------------------------------------------------------------------------
'' CLASS:        cfgBERTest
''
'' METHODS:
'' Public Function PerformTest() As Integer
''------------------------------------------------------------------------------

Public Class cfgBERTest     ' BT HCI
    Inherits radioTest

    ''' <summary>
    ''' Configures bit-error counting. The Reset parameter is a single unsigned byte passed
    ''' alongside the sample size.
    ''' </summary>
    Public Sub New()
        MyBase.New(Test.TestIDs.RADIOTEST_CFG_BIT_ERR, "CFG BIT ERR")
        Parameters.Add(New TestParameter("Sample Size", 1600000, TestParameter.eDataType.TYPE_UINT))
        Parameters.Add(New TestParameter("Reset", 0, TestParameter.eDataType.TYPE_UBYTE))
    End Sub

    Public Overrides Function PerformTest() As Integer
        Return TestEngine.radiotestCfgBitError(TestEngine.truetest_handle, _
            Parameters(0).Value, Parameters(1).Value)
    End Function

End Class
#End Region

''' <summary>
''' Sets the TX PA attenuation. The parameter is typed as a short, so a negative value is accepted
''' and passed straight through.
''' </summary>
Public Class cfgTxPaAttenTest
    Inherits radioTest    'add inheriting class if applicable

    Public Sub New()
        MyBase.New(Test.TestIDs.RADIOTEST_CFG_TX_PA_ATTEN, "CFG TX PA ATTEN")
        Parameters.Add(New TestParameter("TX PA Atten", 0, TestParameter.eDataType.TYPE_SHORT))
    End Sub

    Public Overrides Function PerformTest() As Integer
        Return TestEngine.radiotestCfgTxPaAtten(TestEngine.truetest_handle, _
            Parameters(0).Value)
    End Function

End Class

#Region "cfgTxIfTest class"


Public Class cfgTxIfTest
    Inherits radioTest
    Public Sub New()
        MyBase.New(Test.TestIDs.RADIOTEST_CFG_TX_IF, "CFG TX IF")
        ' The IF offset is a signed integer, so offsets on either side of zero reach the engine
        ' unchanged.
        Parameters.Add(New TestParameter("IF Offset", 0, TestParameter.eDataType.TYPE_INT))
    End Sub

    Public Overrides Function PerformTest() As Integer
        Return TestEngine.radiotestCfgTxIf(TestEngine.truetest_handle, _
            Parameters(0).Value)

    End Function

End Class
#End Region

#Region "cfgXTALFtrimTest class"
''------------------------------------------------------------------------------
'' CLASS:        cfgXTALFtrimTest
''
'' METHODS:
'' Public Function PerformTest() As Integer
''------------------------------------------------------------------------------


Public Class cfgXTALFtrimTest
    Inherits radioTest  'add inheriting class if applicable

    ''' <summary>
    ''' PS key number used only for the support probe in the constructor below.
    ''' </summary>
    Private Const PSKEY_ANA_FTRIM As UInt32 = 502

    Public Sub New()


        ' The base constructor must run first, so the parameter list and the support probe both
        ' come after it.
        MyBase.New(Test.TestIDs.RADIOTEST_CFG_XTAL_FTRIM, "CFG XTAL FTRIM")
        Parameters.Add(New TestParameter("Crystal Trim (hex)", 32, TestParameter.eDataType.TYPE_HEX))

        ' A two-element buffer, since VB array bounds are inclusive, for a one-word read. The
        ' value read back is never used, only whether the read succeeded.
        Dim value(1) As UInt16
        Dim status As UInt16
        ' Probes whether the key can be read by reading it once from the PS_STORES_R store. This
        ' happens while the object is being built, so the handle is used at construction time.
        Dim targetStatus As Integer = TestEngine.psRead(TestEngine.truetest_handle, _
            PSKEY_ANA_FTRIM, PS_STORES_R, 1, value, status)

        ' Status 1 marks the test as supported; any other status hides it through
        ' GetExecuteValidity.
        If targetStatus = 1 Then
            supported = True
        Else
            supported = False
        End If

    End Sub

    ''' <summary>
    ''' Set only in the constructor, so the result of the one-time probe holds for the object's
    ''' lifetime and is not re-read later.
    ''' </summary>
    ReadOnly supported As Boolean
    ''' <summary>
    ''' Reports whether the test may run, using the flag the constructor's PS read produced.
    ''' </summary>
    Public Overrides Function GetExecuteValidity() As Boolean
        Return supported
    End Function

    Public Overrides Function PerformTest() As Integer
        Return TestEngine.radiotestCfgXtalFtrim(TestEngine.truetest_handle, Parameters(0).Value)

    End Function

End Class
#End Region

#Region "cfgUapLapTest class"
''------------------------------------------------------------------------------
'' CLASS:        cfgUapLapTest
''
'' METHODS:
'' Public Function PerformTest() As Integer
''------------------------------------------------------------------------------


Public Class cfgUapLapTest
    Inherits radioTest   'add inheriting class if applicable

    Public Sub New()
        MyBase.New(Test.TestIDs.RADIOTEST_CFG_UAP_LAP, "CFG UAP/LAP")
        ' UAP and LAP are entered as hex values and passed to the engine as numbers, UAP first.
        Parameters.Add(New TestParameter("UAP (hex)", &H6B, TestParameter.eDataType.TYPE_HEX))
        Parameters.Add(New TestParameter("LAP (hex)", &HC6967E, TestParameter.eDataType.TYPE_HEX))
    End Sub

    Public Overrides Function PerformTest() As Integer

        Return TestEngine.radiotestCfgUapLap(TestEngine.truetest_handle, _
            Parameters(0).Value, Parameters(1).Value)
    End Function

End Class
#End Region

#Region "cfgIqTrim class"
''------------------------------------------------------------------------------
'' CLASS:        cfgIqTrim
''
'' METHODS:
'' Public Function PerformTest() As Integer
''------------------------------------------------------------------------------


Public Class cfgIqTrimTest
    Inherits radioTest    'add inheriting class if applicable
    Public Sub New()
        MyBase.New(Test.TestIDs.RADIOTEST_CFG_IQ_TRIM, "CFG IQ TRIM")
        ' Single trim value entered in hex and passed directly to radiotestCfgIqTrim.
        Parameters.Add(New TestParameter("IQ Trim (hex)", 329, TestParameter.eDataType.TYPE_HEX))
    End Sub
    Public Overrides Function PerformTest() As Integer
        Return TestEngine.radiotestCfgIqTrim(TestEngine.truetest_handle, _
                            Parameters(0).Value)

    End Function

End Class
#End Region

#Region "cfgTxTrim class "
''------------------------------------------------------------------------------
'' CLASS:        cfgTxTrim
''
'' METHODS:
'' Public Function PerformTest() As Integer
''------------------------------------------------------------------------------


Public Class cfgTxTrimTest
    Inherits radioTest      'add inheriting class if applicable
    Public Sub New()
        MyBase.New(Test.TestIDs.RADIOTEST_CFG_TX_TRIM, "CFG TX TRIM")
        ' The label gives 0-7 as the range; nothing here checks it, and the value goes to the
        ' engine as entered.
        Parameters.Add(New TestParameter("Trim (0-7)", 7, TestParameter.eDataType.TYPE_UINT))
    End Sub
    Public Overrides Function PerformTest() As Integer
        Return TestEngine.radiotestCfgTxTrim(TestEngine.truetest_handle, _
            Parameters(0).Value)

    End Function

End Class
#End Region

#Region "cfgLoLvl class"
''------------------------------------------------------------------------------
'' CLASS:        cfgLoLvl
''
'' METHODS:
'' Public Function PerformTest() As Integer
''------------------------------------------------------------------------------


Public Class cfgLoLvlTest
    Inherits radioTest  'add inheriting class if applicable

    Public Sub New()
        MyBase.New(Test.TestIDs.RADIOTEST_CFG_LO_LVL, "CFG LO LVL")
        ' As with TX trim, the 0-15 range in the label is not checked here.
        Parameters.Add(New TestParameter("LO level (0-15)", 13, TestParameter.eDataType.TYPE_UINT))
    End Sub

    Public Overrides Function PerformTest() As Integer
        Return TestEngine.radiotestCfgLoLvl(TestEngine.truetest_handle, _
                            Parameters(0).Value)

    End Function

End Class
#End Region

#Region "cfgHoppingSeq class"
''------------------------------------------------------------------------------
'' CLASS:        cfgHoppingSeq
''
'' METHODS:
'' Public Function PerformTest() As Integer
''------------------------------------------------------------------------------


Public Class cfgHoppingSeqTest
    Inherits radioTest  'add inheriting class if applicable
    Public Sub New()
        MyBase.New(Test.TestIDs.RADIOTEST_CFG_HOPPING_SEQUENCE, "CFG HOPPING SEQ")
        ' Each word is a 16-bit mask for 16 channels. 65535 sets all 16 bits, so words 0 to 3
        ' enable channels 0 to 63.
        Parameters.Add(New TestParameter("Channels 15-0", 65535, TestParameter.eDataType.TYPE_USHORT))
        Parameters.Add(New TestParameter("Channels 31-16", 65535, TestParameter.eDataType.TYPE_USHORT))
        Parameters.Add(New TestParameter("Channels 47-32", 65535, TestParameter.eDataType.TYPE_USHORT))
        Parameters.Add(New TestParameter("Channels 63-48", 65535, TestParameter.eDataType.TYPE_USHORT))
        ' The last word covers channels 64 to 78, which is 15 channels, so its default 32767 sets
        ' only the low 15 bits. Together with the four full words that gives 79 channels, 0 to 78.
        Parameters.Add(New TestParameter("Channels 78-64", 32767, TestParameter.eDataType.TYPE_USHORT))

    End Sub
    Public Overrides Function PerformTest() As Integer
        ' Packs the five masks into a UInt16 array in parameter order, lowest channels first. Each
        ' value has to fit in 16 bits.
        Dim hopSeq() As UInt16 = {Parameters(0).Value, Parameters(1).Value, _
            Parameters(2).Value, Parameters(3).Value, Parameters(4).Value}

        Return TestEngine.radiotestCfgHoppingSeq(TestEngine.truetest_handle, hopSeq)
    End Function

End Class
#End Region

#Region "Deep sleep class"
''------------------------------------------------------------------------------
'' CLASS:        deepsleepTest
''------------------------------------------------------------------------------
Public Class deepSleepTest     ' BT HCI
    Inherits radioTest

    Public Sub New()
        ' Takes no parameters. PerformTest sends only the handle.
        MyBase.New(Test.TestIDs.RADIOTEST_DEEP_SLEEP, "DEEP SLEEP")

    End Sub

    ''--------------------------------------------------------------------------
    '' SUBROUTINE:    PerformTest
    '' DESCRIPTION:   Performs this radio test.
    ''
    '' INPUTS:         None
    ''------------------------------------------------------------------------------
    Public Overrides Function PerformTest() As Integer
        Return TestEngine.radiotestDeepSleep(TestEngine.truetest_handle)

    End Function

End Class
#End Region

#Region "pcmLbTest class"
''------------------------------------------------------------------------------
'' CLASS:        pcmLBTest
''
'' METHODS:
'' Public Function PerformTest() As Integer
''------------------------------------------------------------------------------
Public Class pcmLBTest
    Inherits radioTest

    ''' <summary>
    ''' Chains to the protected constructor below, which adds PCM Mode. pcmLBIfTest reuses that
    ''' constructor with its own ID.
    ''' </summary>
    Public Sub New()
        MyClass.New(Test.TestIDs.RADIOTEST_PCM_LB, "PCM LB")
    End Sub

    ''' <summary>
    ''' Derived classes call this with their own ID and name, so PCM Mode is always at index 0
    ''' before they append anything.
    ''' </summary>
    Protected Sub New(ByVal id As Integer, ByVal name As String)
        MyBase.New(id, name)
        Parameters.Add(New TestParameter("PCM Mode", 1, TestParameter.eDataType.TYPE_UINT))
    End Sub

    Public Overrides Function PerformTest() As Integer
        ' Sends only PCM Mode. A derived class that adds parameters has to override this to pass
        ' them.
        Return TestEngine.radiotestPcmLb(TestEngine.truetest_handle, Parameters(0).Value)
    End Function

End Class

''' <summary>
''' Extends pcmLBTest, so index 0 is the inherited PCM Mode and the Interface added here is index 1.
''' </summary>
Public Class pcmLBIfTest
    Inherits pcmLBTest

    Public Sub New()
        MyBase.New(Test.TestIDs.RADIOTEST_PCM_LB_IF, "PCM LB")
        Parameters.Add(New TestParameter("Interface", 0, TestParameter.eDataType.TYPE_UINT))
    End Sub

    Public Overrides Function PerformTest() As Integer
        ' Passes PCM Mode and then Interface, both read from this test's own list.
        Return TestEngine.radiotestPcmLbIf(TestEngine.truetest_handle, _
            Parameters(0).Value, Parameters(1).Value)
    End Function

End Class

''' <summary>
''' Derives from radioTest directly, not from pcmLBTest, so PCM Mode is never added and Interface is
''' index 0.
''' </summary>
Public Class pcmLBHydTest
    Inherits radioTest

    Public Sub New()
        MyBase.New(Test.TestIDs.RADIOTEST_PCM_LB_IF, "PCM LB")
        Parameters.Add(New TestParameter("Interface", 0, TestParameter.eDataType.TYPE_UINT))
    End Sub

    Public Overrides Function PerformTest() As Integer
        ' Calls the same engine function as pcmLBIfTest, but the first argument, which pcmLBIfTest
        ' fills with PCM Mode, is the constant &HDEAD. Interface goes second.
        Return TestEngine.radiotestPcmLbIf(TestEngine.truetest_handle, _
                                           &HDEAD, _
                                           Parameters(0).Value)
    End Function

End Class
#End Region

#Region "pcmExtLbTest class"
''------------------------------------------------------------------------------
'' CLASS:        pcmExtLbTest
''
'' METHODS:
'' Public Function PerformTest() As Integer
''------------------------------------------------------------------------------
Public Class pcmExtLBTest
    Inherits radioTest

    Public Sub New()
        ' Same constructor chaining as pcmLBTest: PCM Mode is added once by the protected
        ' constructor and reused by pcmExtLBIfTest.
        MyClass.New(Test.TestIDs.RADIOTEST_PCM_EXT_LB, "PCM EXT LB")
    End Sub

    Protected Sub New(ByVal id As Integer, ByVal name As String)
        MyBase.New(id, name)
        Parameters.Add(New TestParameter("PCM Mode", 1, TestParameter.eDataType.TYPE_UINT))
    End Sub
    Public Overrides Function PerformTest() As Integer

        ' Sends only PCM Mode from index 0.
        Return TestEngine.radiotestPcmExtLb(TestEngine.truetest_handle, Parameters(0).Value)

    End Function

End Class

''' <summary>
''' Inherits PCM Mode at index 0 and appends Interface at index 1.
''' </summary>
Public Class pcmExtLBIfTest
    Inherits pcmExtLBTest

    Public Sub New()
        MyBase.New(Test.TestIDs.RADIOTEST_PCM_EXT_LB_IF, "PCM EXT LB")
        Parameters.Add(New TestParameter("Interface", 0, TestParameter.eDataType.TYPE_UINT))
    End Sub

    Public Overrides Function PerformTest() As Integer

        ' Passes PCM Mode and Interface in list order.
        Return TestEngine.radiotestPcmExtLbIf(TestEngine.truetest_handle, _
            Parameters(0).Value, Parameters(1).Value)

    End Function

End Class

''' <summary>
''' Stands alone on radioTest with only Interface at index 0, like pcmLBHydTest.
''' </summary>
Public Class pcmExtLBHydTest
    Inherits radioTest
    Public Sub New()
        MyBase.New(Test.TestIDs.RADIOTEST_PCM_EXT_LB_IF, "PCM EXT LB")
        Parameters.Add(New TestParameter("Interface", 0, TestParameter.eDataType.TYPE_UINT))
    End Sub

    Public Overrides Function PerformTest() As Integer

        ' &HDEAD fills the first argument in place of PCM Mode, and Interface is passed second.
        Return TestEngine.radiotestPcmExtLbIf(TestEngine.truetest_handle, &HDEAD, Parameters(0).Value)

    End Function

End Class
#End Region


#Region "Stereo codec loopback"
''' <summary>
''' Stereo codec loopback with a sample rate in Hz and a route. Both are passed to the engine in
''' list order.
''' </summary>
Public Class stereoCodecLBTest
    Inherits radioTest

    Public Sub New()
        MyBase.New(Test.TestIDs.RADIOTEST_CODEC_STEREO_LB, "STEREO CODEC LB")
        Parameters.Add(New TestParameter("Sample Rate (Hz)", 8000, TestParameter.eDataType.TYPE_UINT))
        Parameters.Add(New TestParameter("Route (0-3)", 0, TestParameter.eDataType.TYPE_UINT))
        ' Compares the engine's chip family once, while the test is being built.
        Me.mSupported = (TestEngine.ChipFamily = eChipFamily.BC04) ' Supported on chip family 1 only at this time
    End Sub
    ''' <summary>
    ''' Read-only, so the chip-family result is fixed when the test object is created. If the family
    ''' changes afterwards, this flag does not follow.
    ''' </summary>
    ReadOnly mSupported As Boolean

    ''' <summary>
    ''' Hides the test whenever the constructor's chip-family check failed.
    ''' </summary>
    Public Overrides Function GetExecuteValidity() As Boolean
        GetExecuteValidity = mSupported
    End Function

    Public Overrides Function PerformTest() As Integer
        PerformTest = TestEngine.radiotestStereoCodecLB(TestEngine.truetest_handle, Parameters(0).Value, Parameters(1).Value)
    End Function

End Class

#End Region
#Region "settleTest class"
''------------------------------------------------------------------------------
'' CLASS:        settleTest
''
'' METHODS:
'' Public Function PerformTest() As Integer
''------------------------------------------------------------------------------


Public Class settleTest     ' BT HCI
    Inherits radioTest      'add inheriting class if applicable

    Public Sub New()
        ' Start and finish default to channels 0 and 78, covering the same 79 channels as the
        ' hopping masks.
        MyBase.New(Test.TestIDs.RADIOTEST_SETTLE, "SETTLE")
        Parameters.Add(New TestParameter("Start Channel", 0, TestParameter.eDataType.TYPE_UINT))
        Parameters.Add(New TestParameter("Finish Channel", 78, TestParameter.eDataType.TYPE_UINT))
        mRequiresHq = True  ' Requires HQ to be running
    End Sub

    Public Overrides Function PerformTest() As Integer
        Return TestEngine.radiotestSettle(TestEngine.truetest_handle, _
            Parameters(0).Value, Parameters(1).Value)
    End Function

End Class
#End Region

#Region "pcmToneTest class "
''------------------------------------------------------------------------------
'' CLASS:        pcmToneTest
''
'' METHODS:
'' Public Function PerformTest() As Integer
''------------------------------------------------------------------------------


Public Class pcmToneTest     ' BT HCI
    Inherits radioTest

    Public Sub New()
        ' Chains to the protected constructor so the three tone parameters are defined in one
        ' place and shared with the derived interface and stereo tests.
        MyClass.New(Test.TestIDs.RADIOTEST_PCM_TONE, "PCM TONE")
    End Sub

    ''' <summary>
    ''' Frequency, Amplitude and DC offset become indices 0, 1 and 2. Derived classes append from
    ''' index 3.
    ''' </summary>
    Protected Sub New(ByVal id As Integer, ByVal name As String)
        MyBase.New(id, name)
        Parameters.Add(New TestParameter("Frequency (0-5)", 2, TestParameter.eDataType.TYPE_UINT))
        Parameters.Add(New TestParameter("Amplitude (0-8)", 6, TestParameter.eDataType.TYPE_UINT))
        Parameters.Add(New TestParameter("DC offset", 0, TestParameter.eDataType.TYPE_SHORT))

    End Sub
    Public Overrides Function PerformTest() As Integer
        ' Sends the three tone parameters in list order. DC offset is a short, so negative offsets
        ' pass through.
        Return TestEngine.radiotestPcmTone(TestEngine.truetest_handle, Parameters(0).Value, Parameters(1).Value, Parameters(2).Value)
    End Function

End Class

''' <summary>
''' Inherits the three tone parameters and appends Interface as index 3.
''' </summary>
Public Class pcmToneIfTest
    Inherits pcmToneTest

    Public Sub New()
        MyBase.New(Test.TestIDs.RADIOTEST_PCM_TONE_IF, "PCM TONE")
        Parameters.Add(New TestParameter("Interface", 0, TestParameter.eDataType.TYPE_UINT))
    End Sub

    Public Overrides Function PerformTest() As Integer
        ' Passes all four parameters in list order: the three tone settings and then Interface.
        Return TestEngine.radiotestPcmToneIf(TestEngine.truetest_handle, _
            Parameters(0).Value, Parameters(1).Value, _
            Parameters(2).Value, Parameters(3).Value)
    End Function

End Class

''' <summary>
''' Builds its own list on radioTest with no DC offset parameter: Frequency, Amplitude and then
''' Interface at index 2.
''' </summary>
Public Class pcmToneHydTest
    Inherits radioTest

    Public Sub New()
        MyBase.New(Test.TestIDs.RADIOTEST_PCM_TONE_IF, "PCM TONE")
        Parameters.Add(New TestParameter("Frequency (0-3)", 2, TestParameter.eDataType.TYPE_UINT))
        Parameters.Add(New TestParameter("Amplitude (0-8)", 6, TestParameter.eDataType.TYPE_UINT))
        Parameters.Add(New TestParameter("Interface", 0, TestParameter.eDataType.TYPE_UINT))
    End Sub

    Public Overrides Function PerformTest() As Integer
        ' &HDEADS (the bits of &HDEAD as a Short) takes the DC offset position; Parameters(2) here is Interface, not DC offset.
        Return TestEngine.radiotestPcmToneIf(TestEngine.truetest_handle, _
            Parameters(0).Value, Parameters(1).Value, _
            &HDEADS, Parameters(2).Value)
    End Function

End Class
#End Region

#Region "pcmToneStereoTest class"


''' <summary>
''' Inherits the three tone parameters and appends Channel as index 3.
''' </summary>
Public Class pcmToneStereoTest
    Inherits pcmToneTest

    Public Sub New()
        MyBase.New(Test.TestIDs.RADIOTEST_PCM_TONE_STEREO, "PCM TONE STEREO")
        Parameters.Add(New TestParameter("Channel (0=L&R, 1=L, 2=R)", 0, TestParameter.eDataType.TYPE_SHORT))
    End Sub

    Public Overrides Function PerformTest() As Integer
        ' Passes all four in list order: Frequency, Amplitude, DC offset and Channel.
        Return TestEngine.radiotestPcmToneStereo(TestEngine.truetest_handle, _
            Parameters(0).Value, Parameters(1).Value, Parameters(2).Value, Parameters(3).Value)
    End Function

End Class

''' <summary>
''' Like pcmToneHydTest, it starts from radioTest and keeps no DC offset parameter, so Channel lands
''' at index 2.
''' </summary>
Public Class pcmToneStereoHydTest
    Inherits radioTest
    Public Sub New()
        MyBase.New(Test.TestIDs.RADIOTEST_PCM_TONE_STEREO, "PCM TONE STEREO")
        Parameters.Add(New TestParameter("Frequency (0-3)", 2, TestParameter.eDataType.TYPE_UINT))
        Parameters.Add(New TestParameter("Amplitude (0-8)", 6, TestParameter.eDataType.TYPE_UINT))
        Parameters.Add(New TestParameter("Channel (0=L&R, 1=L, 2=R)", 0, TestParameter.eDataType.TYPE_SHORT))
    End Sub

    Public Overrides Function PerformTest() As Integer
        ' &HDEADS (the bits of &HDEAD as a Short) takes the DC offset position; Parameters(2) here is Channel.
        Return TestEngine.radiotestPcmToneStereo(TestEngine.truetest_handle, _
            Parameters(0).Value, Parameters(1).Value, &HDEADS, Parameters(2).Value)
    End Function

End Class
#End Region

#Region "pcmTimingInTest class"
''------------------------------------------------------------------------------
'' CLASS:        pcmTimingInTest
''
'' METHODS:
'' Public Function PerformTest() As Integer
''------------------------------------------------------------------------------

Public Class pcmTimingInTest     ' BT HCI
    Inherits radioTest

    Public Sub New()
        ' Chains to the two-argument constructor, which adds the PIO line and SYNC/CLK selector.
        ' pcmTimingInIfTest reuses that constructor.
        MyClass.New(Test.TestIDs.RADIOTEST_PCM_TIMING_IN, "PCM TIMING IN")
    End Sub
    ''' <summary>
    ''' Sets indices 0 and 1. This constructor is public, so it can also be used directly with any
    ''' ID and name.
    ''' </summary>
    Public Sub New(ByVal id As Integer, ByVal name As String)
        MyBase.New(id, name)
        Parameters.Add(New TestParameter("PIO line out (0-7)", 0, TestParameter.eDataType.TYPE_UINT))
        Parameters.Add(New TestParameter("0=SYNC, 1=CLK", 0, TestParameter.eDataType.TYPE_UINT))
    End Sub

    Public Overrides Function PerformTest() As Integer
        Return TestEngine.radiotestPcmTimingIn(TestEngine.truetest_handle, Parameters(0).Value, Parameters(1).Value)
    End Function

End Class

''' <summary>
''' Inherits the PIO line and selector and appends Interface as index 2.
''' </summary>
Public Class pcmTimingInIfTest
    Inherits pcmTimingInTest

    Public Sub New()
        MyBase.New(Test.TestIDs.RADIOTEST_PCM_TIMING_IN_IF, "PCM TIMING IN")
        Parameters.Add(New TestParameter("Interface", 0, TestParameter.eDataType.TYPE_UINT))
        ' Evaluated once at construction, like the flag in stereoCodecLBTest.
        Me.mSupported = (TestEngine.ChipFamily = eChipFamily.BC04) 'Only supported on chip family 1 for now
    End Sub
    ReadOnly mSupported As Boolean

    ''' <summary>
    ''' Hides this interface variant unless the constructor's chip-family check passed. The base
    ''' pcmTimingInTest does not override this here.
    ''' </summary>
    Public Overrides Function GetExecuteValidity() As Boolean
        GetExecuteValidity = mSupported
    End Function

    Public Overrides Function PerformTest() As Integer
        ' Passes PIO line, selector and Interface in list order.
        Return TestEngine.radiotestPcmTimingInIf(TestEngine.truetest_handle, Parameters(0).Value, Parameters(1).Value, Parameters(2).Value)

    End Function

End Class
#End Region

#Region "ctsRtsLBTest class"
''------------------------------------------------------------------------------
'' CLASS:        ctsRtsLBTest
''
'' METHODS:
'' Public Function PerformTest() As Integer
''------------------------------------------------------------------------------

Public Class ctsRtsLBTest
    Inherits radioTest     ' BT HCI

    Public Sub New()
        ' Takes no parameters. PerformTest sends only the handle.
        MyBase.New(Test.TestIDs.RADIOTEST_CTS_RTS_LB, "CTS RTS LB")

    End Sub

    ''--------------------------------------------------------------------------
    '' SUBROUTINE:    PerformTest
    '' DESCRIPTION:   Performs this radio test.
    ''
    '' INPUTS:         None
    ''------------------------------------------------------------------------------
    Public Overrides Function PerformTest() As Integer
        Return TestEngine.radiotestCtsRtsLb(TestEngine.truetest_handle)
    End Function

End Class
#End Region
