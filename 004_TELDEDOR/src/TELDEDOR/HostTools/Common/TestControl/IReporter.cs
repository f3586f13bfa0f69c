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

        void Clear(ReportWindows window);

        /// <summary>The window the user has chosen to look at.</summary>
        ReportWindows ActiveReportWindow { get; }

        public enum ReportWindows
        {
            Bluetest = 0,
            Results = 1,
            Both = 2,
        }
    }

    /// <summary>The device that tests run on, reached through a transport.</summary>
    public interface IDeviceControl
    {
        ITransport Transport { get; set; }

        /// <summary>Opens the device on Transport; false when it can't be reached.</summary>
        bool Connect();

        void Disconnect();
    }
}
