using System;
using System.Reflection;
using System.Runtime.CompilerServices;

namespace TELDEDOR.HostTools.Common.Util
{
    /// <summary>
    /// The running program's assembly attributes, for captions and the About box: those of the
    /// entry assembly, or of the caller's assembly where there is none.
    /// </summary>
    public static class AssemblyInfo
    {
        private static T Attribute<T>(Assembly program) where T : Attribute
        {
            return (T)System.Attribute.GetCustomAttribute(program, typeof(T));
        }

        /// <summary>The AssemblyTitle, or the assembly's name when it has none.</summary>
        [MethodImpl(MethodImplOptions.NoInlining)]
        public static string Title()
        {
            Assembly lProgram = Assembly.GetEntryAssembly() ?? Assembly.GetCallingAssembly();
            AssemblyTitleAttribute lTitle = Attribute<AssemblyTitleAttribute>(lProgram);
            return (lTitle != null && lTitle.Title.Length > 0) ? lTitle.Title : lProgram.GetName().Name;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static string Version()
        {
            return (Assembly.GetEntryAssembly() ?? Assembly.GetCallingAssembly()).GetName().Version.ToString();
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public static string Copyright()
        {
            AssemblyCopyrightAttribute lCopyright = Attribute<AssemblyCopyrightAttribute>(Assembly.GetEntryAssembly() ?? Assembly.GetCallingAssembly());
            return lCopyright != null ? lCopyright.Copyright : string.Empty;
        }
    }
}
