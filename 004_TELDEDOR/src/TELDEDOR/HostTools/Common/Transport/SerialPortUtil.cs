using System;
using System.IO.Ports;
using System.Windows.Forms;

namespace TELDEDOR.HostTools.Common.Transport
{
    public static class SerialPortUtil
    {
        /// <summary>Adds the names of the machine's serial ports to the combo box, in order.</summary>
        public static void AddAvailablePorts(ComboBox comboBox)
        {
            string[] lPorts = SerialPort.GetPortNames();
            Array.Sort(lPorts, StringComparer.OrdinalIgnoreCase);
            comboBox.Items.AddRange(lPorts);
        }
    }
}
