using std;

namespace TELDEDOR.HostTools.Common.EngineFrameworkClr
{
	/// <summary>
	/// <c>MessageHandler</c> is a .Net delegate for a native C CMessageHandler object.
	/// </summary>
	public unsafe interface MessageHandler
	{
		void OnProgress(short progress);
		/// <summary>
		/// The native response pointer reaches the listener unchanged.
		/// </summary>
		void OnStatus(StatusLevels level, NativeBuffer* response);
		void OnDebug(DebugLevels level, NativeBuffer* response);
	}
}
