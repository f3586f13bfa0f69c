using System;
using System.Net;

namespace TELDEDOR.HostTools.Common.Transport
{
    /// <summary>The ways a host can reach a chip; a dialog offers the ones allowed.</summary>
    [Flags]
    public enum TransportTypes
    {
        None = 0,
        TRANS_BCSP = 1,
        TRANS_H4 = 2,
        TRANS_H5 = 4,
        TRANS_USB = 8,
        TRANS_SPI = 16,
        All = TRANS_BCSP | TRANS_H4 | TRANS_H5 | TRANS_USB | TRANS_SPI,
    }

    /// <summary>Families of chip that a test engine reports.</summary>
    public enum eChipFamily
    {
        Unknown = 0,
        BC04 = 1,
        HYDRA = 4,
    }

    /// <summary>
    /// How to reach the chip: the transport chosen, its port, its speed (0 where it has none), its
    /// address on a network and the engine's text for all of it.
    /// </summary>
    public interface ITransport
    {
        TransportTypes Type { get; }
        string Port { get; }
        string Trans { get; }
        uint BaudRate { get; }
        IPAddress IPAddress { get; }
    }
}
