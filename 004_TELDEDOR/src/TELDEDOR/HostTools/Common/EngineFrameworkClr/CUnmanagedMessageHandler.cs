/*
 * Bridges native message callbacks to a managed MessageHandler through a GCHandle held in
 * mInstance. set() makes that handle's target a MessageHandler, and each On* override fetches the
 * target through MonoMessageHandler.get and forwards the call only when it is non-null. Dispose
 * frees the handle and zeroes the pointer, so set() and the callbacks are valid only before
 * Dispose.
 */
using System;
using System.Runtime.InteropServices;
using std;

namespace TELDEDOR.HostTools.Common.EngineFrameworkClr
{
	public unsafe class CUnmanagedMessageHandler : CMessageHandler, IDisposable
	{
		internal IntPtr mInstance;

		public CUnmanagedMessageHandler()
		{
			// The handle starts empty, so callbacks that arrive before set() reach no listener
			// and are ignored.
			mInstance = GCHandle.ToIntPtr(GCHandle.Alloc(null));
		}

		public virtual void Dispose()
		{
			GCHandle.FromIntPtr(mInstance).Free();
			mInstance = IntPtr.Zero;
		}

		public void set(MessageHandler value)
		{
			GCHandle handle = GCHandle.FromIntPtr(mInstance);
			handle.Target = value;
		}

		public override void OnProgress(short progress)
		{
			MonoMessageHandler.get(this)?.OnProgress(progress);
		}

		public override void OnStatus(StatusLevels level, NativeBuffer* response)
		{
			MonoMessageHandler.get(this)?.OnStatus(level, response);
		}

		public override void OnDebug(DebugLevels level, NativeBuffer* response)
		{
			MonoMessageHandler.get(this)?.OnDebug(level, response);
		}
	}

	public class CUnmanagedEngineObserver : CMessageHandlerObserver
	{
		public CUnmanagedEngineObserver(CUnmanagedMessageHandler handler) { mHandler = handler; }

		protected CUnmanagedMessageHandler mHandler;
	}

	public static class MonoMessageHandler
	{
		public static MessageHandler get(CUnmanagedMessageHandler value)
		{
			// The cast gives null while the handle is still empty, which is what lets the callers'
			// ?. skip forwarding.
			return (MessageHandler) GCHandle.FromIntPtr(value.mInstance).Target;
		}
	}
}
