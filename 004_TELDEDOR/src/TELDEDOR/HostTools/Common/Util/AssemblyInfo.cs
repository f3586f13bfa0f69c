using System;
using System.Reflection;

namespace TELDEDOR.HostTools.Common.Util
{
    /// <summary>The running program's assembly attributes, for captions and the About box.</summary>
    public static class AssemblyInfo
    {
        private static Assembly Program
        {
            get { return Assembly.GetEntryAssembly() ?? Assembly.GetCallingAssembly(); }
        }

        private static T Attribute<T>() where T : Attribute
        {
            return (T)System.Attribute.GetCustomAttribute(Program, typeof(T));
        }

        /// <summary>The AssemblyTitle, or the assembly's name when it has none.</summary>
        public static string Title()
        {
            AssemblyTitleAttribute lTitle = Attribute<AssemblyTitleAttribute>();
            return (lTitle != null && lTitle.Title.Length > 0) ? lTitle.Title : Program.GetName().Name;
        }

        public static string Version()
        {
            return Program.GetName().Version.ToString();
        }

        public static string Copyright()
        {
            AssemblyCopyrightAttribute lCopyright = Attribute<AssemblyCopyrightAttribute>();
            return lCopyright != null ? lCopyright.Copyright : string.Empty;
        }
    }
}
