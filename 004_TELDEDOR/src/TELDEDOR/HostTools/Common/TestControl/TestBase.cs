using System.Collections.Generic;

namespace TELDEDOR.HostTools.Common.TestControl
{
    /// <summary>
    /// A test that the control lists and runs: its id, name and parameters, a single run and,
    /// where GetContinuousTestPeriod is not 0, a continuous part repeated at that period.
    /// </summary>
    public abstract class TestBase
    {
        /// <summary>The connected device and the reporter, set by the control for every test.</summary>
        public static IDeviceControl mDeviceControl;
        public static IReporter mReporter;

        /// <summary>A separator in the test list; it can't be run.</summary>
        public static readonly TestBase NoTest = new Separator();

        private sealed class Separator : TestBase
        {
            public Separator() : base(-1, "--------------------") { }
            public override int PerformTest() { return 0; }
        }

        protected TestBase(int id, string name)
        {
            ID = id;
            Name = name;
        }

        public int ID { get; }
        public string Name { get; }
        public List<TestParameter> Parameters { get; } = new List<TestParameter>();

        /// <summary>The result line, with {0} for "successful" or "failed".</summary>
        protected virtual string GetReport()
        {
            return Name + " {0}";
        }

        public virtual int RunTest(ref string report)
        {
            int lResult = PerformTest();
            report = GetReport();
            return lResult;
        }

        /// <summary>As RunTest(report), with the reason of a failure in error.</summary>
        public virtual int RunTest(ref string report, ref string error)
        {
            return RunTest(ref report);
        }

        public abstract int PerformTest();

        public virtual int PerformContinuousTest()
        {
            return 0;
        }

        /// <summary>The period of the continuous part in ms; 0 when there is none.</summary>
        public virtual int GetContinuousTestPeriod()
        {
            return 0;
        }

        public virtual bool GetExecuteValidity()
        {
            return true;
        }

        /// <summary>Forgets what the test knows of the device, after the device is reset.</summary>
        public virtual void Reset()
        {
        }

        public override string ToString()
        {
            return Name;
        }
    }
}
