using std;

namespace TELDEDOR.HostTools.Common.EngineFrameworkClr
{
    /// <summary>Levels of the native status callback; cast to StatusLevel.</summary>
    public enum StatusLevels : int
    {
        Info = 0,
        Essential = 1,
        Warning = 2,
        Error = 3,
        All = 4,
    }

    /// <summary>Levels of the native debug callback; cast to DebugLevel.</summary>
    public enum DebugLevels : int
    {
        EntryExit = 0,
        Parameter = 1,
        Enhanced = 2,
        Basic = 3,
        All = 4,
    }

    /// <summary>
    /// The callbacks an engine makes while it works: progress, status and debug messages, each
    /// text in a native string buffer.
    /// </summary>
    public abstract unsafe class CMessageHandler
    {
        public abstract void OnProgress(short progress);
        public abstract void OnStatus(StatusLevels level, NativeBuffer* response);
        public abstract void OnDebug(DebugLevels level, NativeBuffer* response);
    }

    /// <summary>
    /// An observer of an engine on behalf of a message handler; it lives as long as the
    /// MessageHandler that made it.
    /// </summary>
    public abstract class CMessageHandlerObserver
    {
    }
}
