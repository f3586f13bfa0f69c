/*
 * Checks that MessageHandler's static debug and status calls raise the events of a live handler
 * but not of a disposed one, and that the native callback forwards status only after set links it
 * to a handler.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using std;
using TELDEDOR.HostTools.Common.EngineFrameworkClr;
using Xunit;

public class MessageHandlerTests
{
    [Fact]
    public void StaticMessagesReachTheEventsOfLiveHandlersOnly()
    {
        List<string> debug = new List<string>();
        List<string> status = new List<string>();
        MessageHandler handler = new MessageHandler();
        handler.Debug += (s, e) => debug.Add(e.Level + ":" + e.Message);
        handler.Status += (s, e) => status.Add(e.Level + ":" + e.Message);

        // Events report level:text, so "Store {0}" with 7 becomes "Basic:Store 7" and
        // DebugExit(42) becomes "EntryExit:<- 42".
        MessageHandler.DebugBasicFormat("Store {0}", 7);
        MessageHandler.DebugExit(42);
        MessageHandler.StatusWarning("low battery");
        handler.Dispose();
        // Disposing twice must not throw, and the later StatusError must not reach the disposed
        // handler.
        handler.Dispose();
        MessageHandler.StatusError("after dispose");

        Assert.Equal(new[] { "Basic:Store 7", "EntryExit:<- 42" }, debug);
        Assert.Equal(new[] { "Warning:low battery" }, status);
    }

    [Fact]
    public unsafe void NativeCallbackReachesTheHandlerSetOnIt()
    {
        MessageHandler handler = new MessageHandler();
        string received = null;
        handler.Status += (s, e) => received = e.Level + ":" + e.Message;
        CUnmanagedMessageHandler native = new CUnmanagedMessageHandler();

        // The buffer's first pointer-sized bytes take an unmanaged UTF-16 string, which is freed
        // only after both OnStatus calls.
        NativeBuffer message = default(NativeBuffer);
        *(IntPtr*)&message = Marshal.StringToHGlobalUni("chip reset");
        native.OnStatus(StatusLevels.Error, &message);
        // Until set is called, the native callback has no handler to forward to.
        Assert.Null(received);
        native.set(handler);
        native.OnStatus(StatusLevels.Error, &message);
        Marshal.FreeHGlobal(*(IntPtr*)&message);

        Assert.Equal("Error:chip reset", received);
        native.Dispose();
        handler.Dispose();
    }
}
