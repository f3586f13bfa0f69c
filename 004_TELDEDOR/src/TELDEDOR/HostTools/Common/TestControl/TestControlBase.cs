using System;
using System.Drawing;
using System.Windows.Forms;
using TELDEDOR.HostTools.Common.Transport;

namespace TELDEDOR.HostTools.Common.TestControl
{
    /// <summary>
    /// The panel of a test program: the list of tests for the connected device, the edits of the
    /// chosen test's parameters, Run and Stop (a test with a continuous part repeats it on a timer
    /// until stopped), two user buttons, Help and Close, and two report windows of which the
    /// options choose the one shown. A program derives from it, defines its tests and runs them.
    /// </summary>
    public class TestControlBase : UserControl, IReporter
    {
        /// <summary>A separator in the test list; it can't be run.</summary>
        protected static TestBase NoTest
        {
            get { return TestBase.NoTest; }
        }

        protected readonly ListBox ListTests = new ListBox { Name = "listTests", IntegralHeight = false };
        protected readonly ArgumentEdit ArgumentEdit0 = new ArgumentEdit();
        protected readonly ArgumentEdit ArgumentEdit1 = new ArgumentEdit();
        protected readonly ArgumentEdit ArgumentEdit2 = new ArgumentEdit();
        protected readonly ArgumentEdit ArgumentEdit3 = new ArgumentEdit();
        protected readonly ArgumentEdit ArgumentEdit4 = new ArgumentEdit();
        protected readonly Button ButtonRun = new Button { Text = "Run" };
        protected readonly Button ButtonStop = new Button { Text = "Stop" };
        protected readonly Button ButtonUser1 = new Button();
        protected readonly Button ButtonUser2 = new Button();
        protected readonly Button ButtonHelp = new Button { Text = "Help" };
        protected readonly Button ButtonClose = new Button { Text = "Close" };
        protected readonly RadioButton Option1 = new RadioButton { Checked = true };
        protected readonly RadioButton Option2 = new RadioButton();
        private readonly TextBox[] mReportWindows = { NewReportWindow(), NewReportWindow() };
        private readonly Timer mContinuousTimer = new Timer();
        private readonly Timer mConnectionTimer = new Timer { Interval = 100 };
        private ITransport mTransport;
        private TestBase mContinuousTest;

        public event EventHandler ButtonCloseClick;
        public event EventHandler ConnectionAttempt;
        public event EventHandler ConnectionSuccess;

        public TestControlBase()
        {
            ListTests.SetBounds(8, 8, 210, 250);
            ArgumentEdit[] lEdits = { ArgumentEdit0, ArgumentEdit1, ArgumentEdit2, ArgumentEdit3, ArgumentEdit4 };
            for (int i = 0; i < lEdits.Length; i++)
            {
                lEdits[i].Location = new Point(226, 8 + 26 * i);
            }
            ButtonRun.SetBounds(226, 146, 66, 23);
            ButtonStop.SetBounds(297, 146, 66, 23);
            ButtonHelp.SetBounds(368, 146, 66, 23);
            ButtonUser1.SetBounds(226, 176, 66, 23);
            ButtonUser2.SetBounds(297, 176, 66, 23);
            ButtonClose.SetBounds(368, 176, 66, 23);
            Option1.SetBounds(226, 210, 100, 20);
            Option2.SetBounds(330, 210, 100, 20);
            foreach (TextBox lWindow in mReportWindows)
            {
                lWindow.SetBounds(8, 266, 426, 200);
                lWindow.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            }
            mReportWindows[1].Visible = false;
            Controls.AddRange(new Control[] { ListTests, ArgumentEdit0, ArgumentEdit1, ArgumentEdit2, ArgumentEdit3, ArgumentEdit4,
                ButtonRun, ButtonStop, ButtonHelp, ButtonUser1, ButtonUser2, ButtonClose, Option1, Option2, mReportWindows[0], mReportWindows[1] });
            Size = new Size(500, 528);

            ListTests.SelectedIndexChanged += (s, e) => SelectTest(ListTests.SelectedItem as TestBase);
            ListTests.DoubleClick += (s, e) => RunSelectedTest();
            ButtonRun.Click += (s, e) => RunSelectedTest();
            ButtonStop.Click += (s, e) => StopCurrentTest();
            ButtonUser1.Click += (s, e) => OnButtonUser1Click(e);
            ButtonUser2.Click += (s, e) => OnButtonUser2Click(e);
            ButtonHelp.Click += (s, e) => Help.ShowHelp(this, HelpFilePath);
            ButtonClose.Click += (s, e) => ButtonCloseClick?.Invoke(this, e);
            Option1.CheckedChanged += (s, e) => ShowActiveReportWindow();
            mContinuousTimer.Tick += (s, e) => ContinuousTick();
            mConnectionTimer.Tick += (s, e) =>
            {
                StopConnectionTimer();
                Connect();
            };
            EnableButtons(false);
        }

        private static TextBox NewReportWindow()
        {
            return new TextBox { Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Vertical, BackColor = SystemColors.Window, Font = new Font(FontFamily.GenericMonospace, 8.25f) };
        }

        public string HelpFilePath { get; set; }

        /// <summary>The device the tests run on; set by the derived control.</summary>
        protected IDeviceControl DeviceControl { get; set; }

        /// <summary>Setting the transport connects the device and defines its tests.</summary>
        public ITransport Transport
        {
            get { return mTransport; }
            set
            {
                mTransport = value;
                Connect();
            }
        }

        /// <summary>The test whose continuous part is running; setting one starts its timer.</summary>
        protected TestBase ContinuousTest
        {
            get { return mContinuousTest; }
            set
            {
                mContinuousTimer.Stop();
                mContinuousTest = value;
                if (value != null)
                {
                    mContinuousTimer.Interval = Math.Max(1, value.GetContinuousTestPeriod());
                    mContinuousTimer.Start();
                }
            }
        }

        /// <summary>Connects again on the transport once the message loop runs.</summary>
        protected void StartConnectionTimer()
        {
            mConnectionTimer.Start();
        }

        protected void StopConnectionTimer()
        {
            mConnectionTimer.Stop();
        }

        /// <summary>Empties the test list and the edits and disables the buttons, as before a connection.</summary>
        protected void ResetUI()
        {
            StopCurrentTest();
            ListTests.Items.Clear();
            SelectTest(null);
            EnableButtons(false);
        }

        /// <summary>Enables or disables the test list, Run and Stop; callable from any thread.</summary>
        protected void EnableTests(bool enable)
        {
            EnableControl(ListTests, enable);
            EnableControl(ButtonRun, enable);
            EnableControl(ButtonStop, enable);
        }

        protected void EnableControl(Control control, bool enable)
        {
            if (control.InvokeRequired)
            {
                control.BeginInvoke((Action)(() => control.Enabled = enable));
            }
            else
            {
                control.Enabled = enable;
            }
        }

        private void Connect()
        {
            ConnectionAttempt?.Invoke(this, EventArgs.Empty);
            StopCurrentTest();
            EnableButtons(false);
            ListTests.Items.Clear();
            TestBase.mDeviceControl = DeviceControl;
            TestBase.mReporter = this;
            DeviceControl.Transport = mTransport;
            if (!DeviceControl.Connect())
            {
                Report(IReporter.ReportWindows.Both, "Connection to the device failed");
                return;
            }
            if (!ConfigureDevice())
            {
                Report(IReporter.ReportWindows.Both, "Device configuration failed");
                return;
            }
            DefineTests();
            EnableButtons(true);
            if (ListTests.Items.Count > 0)
            {
                ListTests.SelectedIndex = 0;
            }
            ConnectionSuccess?.Invoke(this, EventArgs.Empty);
        }

        /// <summary>Closes the device and connects it again on the same transport.</summary>
        protected void ReConnect()
        {
            DeviceControl.Disconnect();
            Connect();
        }

        /// <summary>Stops any continuous test and closes the device.</summary>
        public void Close()
        {
            StopCurrentTest();
            if (DeviceControl != null)
            {
                DeviceControl.Disconnect();
            }
        }

        protected void AddTest(TestBase test)
        {
            ListTests.Items.Add(test);
        }

        /// <summary>Forgets what each test knows of the device, as after a reset.</summary>
        protected void ResetTests()
        {
            foreach (TestBase lTest in ListTests.Items)
            {
                lTest.Reset();
            }
        }

        protected void StopCurrentTest()
        {
            ContinuousTest = null;
        }

        protected virtual void EnableButtons(bool enable)
        {
            ListTests.Enabled = enable;
            ButtonRun.Enabled = enable;
            ButtonStop.Enabled = enable;
            ButtonUser1.Enabled = enable;
            ButtonUser2.Enabled = enable;
        }

        private void SelectTest(TestBase test)
        {
            foreach (ArgumentEdit lEdit in new[] { ArgumentEdit0, ArgumentEdit1, ArgumentEdit2, ArgumentEdit3, ArgumentEdit4 })
            {
                lEdit.TestParameter = null;
            }
            if (test == null || test == NoTest)
            {
                ButtonRun.Enabled = false;
                return;
            }
            if (!OnSetTestParameters(test))
            {
                ArgumentEdit[] lEdits = { ArgumentEdit0, ArgumentEdit1, ArgumentEdit2, ArgumentEdit3, ArgumentEdit4 };
                for (int i = 0; i < test.Parameters.Count && i < lEdits.Length; i++)
                {
                    lEdits[i].TestParameter = test.Parameters[i];
                }
            }
            ButtonRun.Enabled = ListTests.Enabled && IsTestValid(test);
        }

        private void RunSelectedTest()
        {
            TestBase lTest = ListTests.SelectedItem as TestBase;
            if (lTest == null || lTest == NoTest)
            {
                return;
            }
            StopCurrentTest();
            if (ReportTestValidity(lTest))
            {
                PerformTest(lTest);
            }
        }

        private void ContinuousTick()
        {
            if (mContinuousTest != null)
            {
                PerformContinuousTest(mContinuousTest);
            }
        }

        protected virtual void OnButtonUser1Click(EventArgs e)
        {
        }

        protected virtual void OnButtonUser2Click(EventArgs e)
        {
        }

        /// <summary>Whether the test can run; decides whether Run is enabled.</summary>
        protected virtual bool IsTestValid(TestBase theTest)
        {
            return theTest.GetExecuteValidity();
        }

        /// <summary>Whether the test can run, reporting why not; checked before each run.</summary>
        protected virtual bool ReportTestValidity(TestBase theTest)
        {
            if (!theTest.GetExecuteValidity())
            {
                Report(IReporter.ReportWindows.Both, "Test not supported: " + theTest.Name);
                return false;
            }
            return true;
        }

        protected virtual bool ConfigureDevice()
        {
            return true;
        }

        protected virtual void DefineTests()
        {
        }

        /// <summary>Binds the edits for the test; false leaves them to the default, one a parameter.</summary>
        protected virtual bool OnSetTestParameters(TestBase theTest)
        {
            return false;
        }

        protected virtual void PerformTest(TestBase theTest)
        {
            string lReport = null;
            int lResult = theTest.RunTest(ref lReport);
            Report(IReporter.ReportWindows.Both, string.Format(lReport, lResult == 1 ? "successful" : "failed"));
        }

        protected virtual int PerformContinuousTest(TestBase theTest)
        {
            return theTest.PerformContinuousTest();
        }

        // IReporter

        public IReporter.ReportWindows ActiveReportWindow
        {
            get { return Option1.Checked ? IReporter.ReportWindows.Bluetest : IReporter.ReportWindows.Results; }
        }

        private void ShowActiveReportWindow()
        {
            mReportWindows[0].Visible = Option1.Checked;
            mReportWindows[1].Visible = !Option1.Checked;
        }

        private TextBox[] Windows(IReporter.ReportWindows window)
        {
            return window == IReporter.ReportWindows.Both ? mReportWindows : new[] { mReportWindows[(int)window] };
        }

        public void Report(IReporter.ReportWindows window, string text)
        {
            foreach (TextBox lWindow in Windows(window))
            {
                lWindow.AppendText(text + Environment.NewLine);
            }
        }

        public void ReportBits(IReporter.ReportWindows window, string format, ushort value)
        {
            Report(window, string.Format(format, value) + "  " + Convert.ToString(value, 2).PadLeft(16, '0'));
        }

        public void ReportBits(IReporter.ReportWindows window, string format, uint value)
        {
            Report(window, string.Format(format, value) + "  " + Convert.ToString(value, 2).PadLeft(32, '0'));
        }

        public void ReportBits(IReporter.ReportWindows window, string format, ulong value)
        {
            Report(window, string.Format(format, value) + "  " + Convert.ToString((long)value, 2).PadLeft(64, '0'));
        }

        public void Clear(IReporter.ReportWindows window)
        {
            foreach (TextBox lWindow in Windows(window))
            {
                lWindow.Clear();
            }
        }
    }
}
