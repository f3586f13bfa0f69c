using Microsoft.Win32;

namespace TELDEDOR.HostTools.Common.Util
{
    /// <summary>
    /// A program's settings kept between runs, under the current user's
    /// Software\TELDEDOR\&lt;program title&gt; key.
    /// </summary>
    public class Registry
    {
        private readonly string mKeyPath;

        public Registry()
        {
            mKeyPath = @"Software\TELDEDOR\" + AssemblyInfo.Title();
            Strings = new StringValues(this);
        }

        /// <summary>The string settings by name; a missing one reads as null.</summary>
        public StringValues Strings { get; }

        public class StringValues
        {
            private readonly Registry mOwner;

            internal StringValues(Registry owner)
            {
                mOwner = owner;
            }

            public object this[string name]
            {
                get
                {
                    using (RegistryKey lKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(mOwner.mKeyPath))
                    {
                        return lKey == null ? null : lKey.GetValue(name) as string;
                    }
                }
                set
                {
                    using (RegistryKey lKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(mOwner.mKeyPath))
                    {
                        lKey.SetValue(name, (string)value ?? string.Empty);
                    }
                }
            }
        }
    }
}
