using System;

namespace TELDEDOR.HostTools.Common.Transport
{
    /// <summary>The ways a host can reach a chip; a dialog offers the ones allowed.</summary>
    [Flags]
    public enum TransportTypes
    {
        None = 0,
        BCSP = 1,
        H4 = 2,
        H5 = 4,
        USB = 8,
        SPI = 16,
        All = BCSP | H4 | H5 | USB | SPI,
    }

    /// <summary>Families of chip that a test engine reports.</summary>
    public enum eChipFamily
    {
        Unknown = 0,
        BC04 = 1,
        HYDRA = 4,
    }

    /// <summary>How to reach the chip: the transport chosen, its port and its speed.</summary>
    public interface ITransport
    {
        TransportTypes TransportType { get; }
        string Port { get; }
        int BaudRate { get; }
    }
}
