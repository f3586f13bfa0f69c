using System.Collections.Generic;
using System.Runtime.InteropServices;
using std;

namespace TELDEDOR.HostTools.Common.EngineFrameworkClr
{
	/// <summary>
	/// <c>MessageHandler</c> is a .Net delegate for a native C CMessageHandler object.
	/// </summary>
	public unsafe partial class MessageHandler
	{
		/// <summary>
		/// The handlers made and not yet disposed; the static Debug* and Status* methods reach
		/// the events of each of them.
		/// </summary>
		private static readonly List<MessageHandler> mLiveHandlers = new List<MessageHandler>();

		private static string mErrorMsg;

		/// <summary>
		/// Makes the native handler that the engine calls back, set to this instance, and the
		/// engine observer that holds it. Dispose frees both.
		/// </summary>
		public MessageHandler()
		{
			CUnmanagedMessageHandler lUnmanaged = new CUnmanagedMessageHandler();
			lUnmanaged.set(this);
			mUnmanaged = (CUnmanagedMessageHandler*)GCHandle.ToIntPtr(GCHandle.Alloc(lUnmanaged));
			mEngineObserver = (CUnmanagedEngineObserver*)GCHandle.ToIntPtr(GCHandle.Alloc(new CUnmanagedEngineObserver(lUnmanaged)));
			lock (mLiveHandlers)
			{
				mLiveHandlers.Add(this);
			}
		}

		/// <summary>The text of the last SetErrorMsg, or null.</summary>
		public static string ErrorMsg { get { return mErrorMsg; } }

		/// <summary>Records an error for the framework's last-error report.</summary>
		public static void SetErrorMsg(int code, string message)
		{
			mErrorMsg = message;
		}

		private static MessageHandler[] LiveHandlers()
		{
			lock (mLiveHandlers)
			{
				return mLiveHandlers.ToArray();
			}
		}

		/// <summary>
		/// Raises Debug on every live handler. Entry and exit markers carry the return value, when
		/// there is one, after the marker text.
		/// </summary>
		private static void EmitDebugMessage(DebugLevel level, bool entry, bool exit, string message, object retVal)
		{
			string lText = (retVal == null) ? message : message + " " + retVal;
			foreach (MessageHandler lHandler in LiveHandlers())
			{
				lHandler.raise_Debug(lHandler, new DebugEventArgs(level, lText));
			}
		}

		private static void NotifyStatus(StatusLevel level, string message)
		{
			foreach (MessageHandler lHandler in LiveHandlers())
			{
				lHandler.raise_Status(lHandler, new StatusEventArgs(level, message));
			}
		}
	}
}
