using System;
using System.Windows.Forms;
using log4net;
using log4net.Appender;
using log4net.Config;
using log4net.Layout;
using TELDEDOR.HostTools.Common.EngineFrameworkClr;

namespace TELDEDOR.HostTools.ConfigApp
{
    internal static class Program
    {
        /// <summary>
        /// Logs the MessageHandler's debug and status messages through log4net, into the memory
        /// that the log viewer reads, and runs the main window over the framework.
        /// </summary>
        [STAThread]
        private static void Main()
        {
            Application.EnableVisualStyles();
            Application.SetCompatibleTextRenderingDefault(false);
            using (MessageHandler lMessages = StartLog())
            {
                Application.Run(new MainForm(new FrameworkFacade()));
            }
        }

        internal static MessageHandler StartLog()
        {
            MemoryAppender lAppender = new MemoryAppender { Layout = new PatternLayout("%date{HH:mm:ss.fff} %-5level %message%newline") };
            lAppender.ActivateOptions();
            BasicConfigurator.Configure(LogManager.GetRepository(typeof(Program).Assembly), lAppender);
            ILog lLog = LogManager.GetLogger(typeof(Program));
            MessageHandler lMessages = new MessageHandler();
            lMessages.Debug += (sender, e) => lLog.Debug(e.Message);
            lMessages.Status += (sender, e) => lLog.Info(e.Level + ": " + e.Message);
            return lMessages;
        }
    }
}
