using TELDEDOR.HostTools.Common.Transport;

namespace TELDEDOR.HostTools.Common.TestControl
{
    /// <summary>Where tests write their results: report windows the user switches between.</summary>
    public interface IReporter
    {
        void Report(ReportWindows window, string text);

        /// <summary>Reports String.Format(format, value) followed by the value's bits.</summary>
        void ReportBits(ReportWindows window, string format, ushort value);
        void ReportBits(ReportWindows window, string format, uint value);
        void ReportBits(ReportWindows window, string format, ulong value);

        void Clear(ReportWindows window);

        /// <summary>The window the user has chosen to look at.</summary>
        ReportWindows ActiveReportWindow { get; }

        /// <summary>
        /// The windows by the names the programs give them: a program with one log (Main, Control,
        /// Tests, Debug, Tester) writes them all to the first window.
        /// </summary>
        public enum ReportWindows
        {
            Bluetest = 0,
            Results = 1,
            Both = 2,
            Main = Bluetest,
            Control = Bluetest,
            Tests = Bluetest,
            Debug = Bluetest,
            Tester = Bluetest,
        }
    }

    /// <summary>The device that tests run on, reached through a transport.</summary>
    public interface IDeviceControl
    {
        ITransport Transport { get; set; }
        bool Connected { get; }
        string ChipName { get; }

        /// <summary>Opens the device on Transport; false when it can't be reached.</summary>
        bool Connect();

        void Disconnect();
    }
}
