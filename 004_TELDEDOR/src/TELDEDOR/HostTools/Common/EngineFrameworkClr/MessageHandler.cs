/*
 * Routes tool-framework messages to application event handlers in two ways. Static helpers format
 * text and, unless design mode is on, send debug output through EmitDebugMessage (only once
 * NativeModule reports it is ready) or status output through NotifyStatus, with one family of
 * helpers per level. The instance callbacks OnStatus, OnProgress and OnDebug, reached from
 * CUnmanagedMessageHandler, turn a native buffer into a string, wrap it in the matching EventArgs
 * and raise the Status, Progress or Debug event with the handler as sender. Dispose releases the
 * native handler, frees the observer's GCHandle and removes the instance from mLiveHandlers, in
 * that order.
 */
using System;
using System.Runtime.InteropServices;

namespace TELDEDOR.HostTools.Common.EngineFrameworkClr
{
    /// <summary>
    /// Class encapsulating the message handler status event data.
    /// </summary>
    public class StatusEventArgs : EventArgs
    {
        /// <summary>
        /// Typed as Enum so it can carry a StatusLevel; OnStatus boxes the converted level here,
        /// and a receiver must cast it back to read it as that type.
        /// </summary>
        public Enum     Level;
        public string   Message;
        public StatusEventArgs(Enum level, string message)
        {
            Level = level;
            Message = message;
        }
    }

    /// <summary>
    /// Class encapsulating the message handler progress status event data. 
    /// </summary>
    public class ProgressEventArgs : EventArgs
    {
        /// <summary>
        /// Carries the native progress value unchanged; nothing here limits its range, so any short
        /// value, negative ones included, can arrive.
        /// </summary>
        public short        Value;
        public ProgressEventArgs(short value)
        {
            Value = value;
        }
    }

    /// <summary>
    /// Class encapsulating the message handler debug event data.
    /// </summary>
    public class DebugEventArgs : System.EventArgs
    {
        /// <summary>
        /// Holds a DebugLevel boxed as Enum, set by OnDebug from the native DebugLevels value.
        /// </summary>
        public Enum     Level;
        public string   Message;
        public DebugEventArgs(Enum level, string message)
        {
            Level = level;
            Message = message;
        }
    }


    /// <summary>
    /// Components of the tools framework that require the ability to emit error, warning, 
    /// progress and informational messages use a message handler object to allow applications 
    /// to decide how those messages are reported.  Message handler objects have events to which 
    /// applications can attach event handlers.  Framework components would generate these events
    /// to pass messages
    /// </summary>
    public partial class MessageHandler : IDisposable
    {
    // Public types:

        /// <summary>
        /// Delegate type for debug event handlers.  Such delegates receive the sender and event
        /// data for debug events.
        /// </summary>
        /// <param name="sender">The object (in this case a MessageHandler instance) that generated this debug event.</param>
        /// <param name="e">A DebugEventArgs instance containing debug event data</param>
        public delegate void DebugEventHandler(object sender, DebugEventArgs e);

        /// <summary>
        /// Delegate type for progress status event handlers.  Such delegates receive the sender and 
        /// event data for progress status events.
        /// </summary>
        /// <param name="sender">The object (in this case a MessageHandler instance) that generated this progress status event.</param>
        /// <param name="e">A ProgressEventArgs instance containing progress status event data</param>
        public delegate void ProgressEventHandler(object sender, ProgressEventArgs e);

        /// <summary>
        /// Delegate type for status event handlers.  Such delegates receive the sender and 
        /// event data for message handler status events.
        /// </summary>
        /// <param name="sender">The object (in this case a MessageHandler instance) that generated this message handler status event.</param>
        /// <param name="e">A StatusEventArgs instance containing message handler status event data</param>
        public delegate void StatusEventHandler(object sender, StatusEventArgs e);

        /// <summary>
        /// Static, so one flag covers every instance and every helper; while it is true, each
        /// helper and each On* callback returns without formatting text or raising anything.
        /// </summary>
        private static bool mInDesignMode = false;

    // Static methods:
        public static void DebugEntry()
        {
            // Debug helpers also require NativeModule.IsNativeReady(), whereas the status helpers
            // test only the design-mode flag. DebugEntry passes true then false as the two flags
            // and the exit helpers pass false then true, so those flags are what set entry apart
            // from exit; the other debug helpers pass false for both.
            if ((!mInDesignMode) && NativeModule.IsNativeReady())
            {
                EmitDebugMessage(DebugLevel.EntryExit, true, false, "->", null);
            }
        }
        
        public static void DebugExit(Object aRetVal)
        {
            if (!mInDesignMode && NativeModule.IsNativeReady())
            {
                // A null result is delegated to DebugExit(), which re-checks the same guard and
                // emits "<-" with a null value argument.
                if (aRetVal == null)
                {
                    // Emit "null" as result
                    DebugExit();
                }
                else
                {
                    // A non-null return value goes through untouched as the fifth argument, next
                    // to the "<-" marker.
                    EmitDebugMessage(DebugLevel.EntryExit, false, true, "<-", aRetVal);
                }
            }
        }

        public static void DebugExit()
        {
            if (!mInDesignMode && NativeModule.IsNativeReady())
            {
                EmitDebugMessage(DebugLevel.EntryExit, false, true, "<-", null);
            }
        }

        public static void DebugExitFormat(String aFormat, params object[] aArgs)
        {
            string lMessage = null;
            if (!mInDesignMode && NativeModule.IsNativeReady())
            {
                // string.Format throws ArgumentNullException on a null format, so a null format is
                // turned into the fixed text "<- <null>" instead. For example,
                // DebugExitFormat("{0} items", 3) emits "<-" with "3 items" as the value argument.
                if (aFormat != null)
                {
                    lMessage = string.Format(aFormat, aArgs);
                    EmitDebugMessage(DebugLevel.EntryExit, false, true, "<-", lMessage);
                }
                else
                {
                    // Emit "null" as result
                    EmitDebugMessage(DebugLevel.EntryExit, false, true, "<- <null>", null);
                }
            }
        }

        public static void NotifyDebug(DebugLevel debugLevel, String aFormat, params object[] args)
        {
            string lMessage = null;
            if (!mInDesignMode && NativeModule.IsNativeReady())
            {
                // Unlike DebugExitFormat there is no null check here, so a null format makes
                // string.Format throw. The formatted text goes in the fourth argument, the message
                // slot, and the fifth is null.
                lMessage = string.Format(aFormat, args);
                EmitDebugMessage(debugLevel, false, false, lMessage, null);
            }
        }

        public static void NotifyDebug(DebugLevel debugLevel, String text)
        {
            if (!mInDesignMode && NativeModule.IsNativeReady())
            {
                // The text is passed as given, without formatting, so braces in it need no
                // escaping.
                EmitDebugMessage(debugLevel, false, false, text, null);
            }
        }

        // Exception enabled debug logging
        // -------------------------------
        // These convenience functions allow the user to log
        // an exception that has been caught in code.

        public static void DebugBasic(Object message, Exception exception)
        {
            if (!mInDesignMode && NativeModule.IsNativeReady())
            {
                // Both message and exception must be non-null because ToString is called on each;
                // the two texts are joined by one space, e.g. "Load failed" followed by the
                // exception's ToString text.
                string lMessage = string.Format("{0} {1}", message.ToString(), exception.ToString());
                EmitDebugMessage(DebugLevel.Basic, false, false, lMessage, null);
            }
        }
        public static void DebugBasic(Object message)
        {
            if (!mInDesignMode && NativeModule.IsNativeReady())
            {
                // message must be non-null; any object's ToString text is used, so passing an
                // exception alone logs its full ToString output.
                string lMessage = message.ToString();
                EmitDebugMessage(DebugLevel.Basic, false, false, lMessage, null);
            }
        }
        /// <summary>
        /// The Format overloads mirror string.Format's own overloads and build the text only inside
        /// the guard, so arguments are not formatted at all when debug output is off or native code
        /// is not ready.
        /// </summary>
        public static void DebugBasicFormat(String format, Object arg0, Object arg1, Object arg2)
        {
            string lMessage = null;
            if (!mInDesignMode && NativeModule.IsNativeReady())
            {
                lMessage = string.Format(format, arg0, arg1, arg2);
                EmitDebugMessage(DebugLevel.Basic, false, false, lMessage, null);
            }
        }
        public static void DebugBasicFormat(String format, Object arg0, Object arg1)
        {
            string lMessage = null;
            if (!mInDesignMode && NativeModule.IsNativeReady())
            {
                lMessage = string.Format(format, arg0, arg1);
                EmitDebugMessage(DebugLevel.Basic, false, false, lMessage, null);
            }
        }
        /// <summary>
        /// The provider controls culture-specific formatting, e.g. which decimal separator appears
        /// when a double argument is formatted with {0:F2}.
        /// </summary>
        public static void DebugBasicFormat(IFormatProvider provider, string format, params object[] args)
        {
            string lMessage = null;
            if (!mInDesignMode && NativeModule.IsNativeReady())
            {
                lMessage = string.Format(provider, format, args);
                EmitDebugMessage(DebugLevel.Basic, false, false, lMessage, null);
            }
        }
        /// <summary>
        /// If args is a null array or has fewer items than the format refers to, string.Format
        /// throws, and the exception propagates to the caller.
        /// </summary>
        public static void DebugBasicFormat(String format, params object[] args)
        {
            string lMessage = null;
            if (!mInDesignMode && NativeModule.IsNativeReady())
            {
                lMessage = string.Format(format, args);
                EmitDebugMessage(DebugLevel.Basic, false, false, lMessage, null);
            }
        }
        public static void DebugBasicFormat(String format, Object arg0)
        {
            string lMessage = null;
            if (!mInDesignMode && NativeModule.IsNativeReady())
            {
                lMessage = string.Format(format, arg0);
                EmitDebugMessage(DebugLevel.Basic, false, false, lMessage, null);
            }
        }

        /// <summary>
        /// Same composition as DebugBasic but tagged DebugLevel.Enhanced, so the level alone
        /// separates the two families.
        /// </summary>
        public static void DebugEnhanced(Object message, Exception exception)
        {
            if (!mInDesignMode && NativeModule.IsNativeReady())
            {
                string lMessage = string.Format("{0} {1}", message.ToString(), exception.ToString());
                EmitDebugMessage(DebugLevel.Enhanced, false, false, lMessage, null);
            }
        }
        public static void DebugEnhanced(Object message)
        {
            if (!mInDesignMode && NativeModule.IsNativeReady())
            {
                string lMessage = message.ToString();
                EmitDebugMessage(DebugLevel.Enhanced, false, false, lMessage, null);
            }
        }
        /// <summary>
        /// Each Enhanced Format overload matches its Basic counterpart argument for argument; only
        /// the level passed to EmitDebugMessage differs.
        /// </summary>
        public static void DebugEnhancedFormat(String format, Object arg0, Object arg1, Object arg2)
        {
            string lMessage = null;
            if (!mInDesignMode && NativeModule.IsNativeReady())
            {
                lMessage = string.Format(format, arg0, arg1, arg2);
                EmitDebugMessage(DebugLevel.Enhanced, false, false, lMessage, null);
            }
        }
        public static void DebugEnhancedFormat(String format, Object arg0, Object arg1)
        {
            string lMessage = null;
            if (!mInDesignMode && NativeModule.IsNativeReady())
            {
                lMessage = string.Format(format, arg0, arg1);
                EmitDebugMessage(DebugLevel.Enhanced, false, false, lMessage, null);
            }
        }
        /// <summary>
        /// This is the only Enhanced overload whose formatting does not follow the current culture;
        /// the provider decides it instead.
        /// </summary>
        public static void DebugEnhancedFormat(IFormatProvider provider, string format, params object[] args)
        {
            string lMessage = null;
            if (!mInDesignMode && NativeModule.IsNativeReady())
            {
                lMessage = string.Format(provider, format, args);
                EmitDebugMessage(DebugLevel.Enhanced, false, false, lMessage, null);
            }
        }
        public static void DebugEnhancedFormat(String format, params object[] args)
        {
            string lMessage = null;
            if (!mInDesignMode && NativeModule.IsNativeReady())
            {
                lMessage = string.Format(format, args);
                EmitDebugMessage(DebugLevel.Enhanced, false, false, lMessage, null);
            }
        }
        public static void DebugEnhancedFormat(String format, Object arg0)
        {
            string lMessage = null;
            if (!mInDesignMode && NativeModule.IsNativeReady())
            {
                lMessage = string.Format(format, arg0);
                EmitDebugMessage(DebugLevel.Enhanced, false, false, lMessage, null);
            }
        }


        // Status message logging
        // ----------------------
        //
        public static void StatusInfo(Object message)
        {
            // Status helpers skip the native-readiness test that the debug helpers use, so they
            // format and call NotifyStatus whenever design mode is off. message must be non-null
            // since ToString is called on it.
            string lMessage = null;
            if (!mInDesignMode)
            {
                lMessage = message.ToString();
                NotifyStatus(StatusLevel.Info, lMessage);
            }
        }
        /// <summary>
        /// The Info, Essential, Warning and Error families are identical apart from the StatusLevel
        /// passed to NotifyStatus, so keeping them consistent means editing all four.
        /// </summary>
        public static void StatusInfoFormat(String format, Object arg0, Object arg1, Object arg2)
        {
            string lMessage = null;
            if (!mInDesignMode)
            {
                lMessage = string.Format(format, arg0, arg1, arg2);
                NotifyStatus(StatusLevel.Info, lMessage);
            }
        }
        public static void StatusInfoFormat(String format, Object arg0, Object arg1)
        {
            string lMessage = null;
            if (!mInDesignMode)
            {
                lMessage = string.Format(format, arg0, arg1);
                NotifyStatus(StatusLevel.Info, lMessage);
            }
        }
        /// <summary>
        /// Culture-aware variant: the provider is handed straight to string.Format along with the
        /// format and args.
        /// </summary>
        public static void StatusInfoFormat(IFormatProvider provider, string format, params object[] args)
        {
            string lMessage = null;
            if (!mInDesignMode)
            {
                lMessage = string.Format(provider, format, args);
                NotifyStatus(StatusLevel.Info, lMessage);
            }
        }
        public static void StatusInfoFormat(String format, params object[] args)
        {
            string lMessage = null;
            if (!mInDesignMode)
            {
                lMessage = string.Format(format, args);
                NotifyStatus(StatusLevel.Info, lMessage);
            }
        }
        public static void StatusInfoFormat(String format, Object arg0)
        {
            string lMessage = null;
            if (!mInDesignMode)
            {
                lMessage = string.Format(format, arg0);
                NotifyStatus(StatusLevel.Info, lMessage);
            }
        }

        /// <summary>
        /// Tagged StatusLevel.Essential; otherwise this family follows StatusInfo exactly.
        /// </summary>
        public static void StatusEssential(Object message)
        {
            string lMessage = null;
            if (!mInDesignMode)
            {
                lMessage = message.ToString();
                NotifyStatus(StatusLevel.Essential, lMessage);
            }
        }
        public static void StatusEssentialFormat(String format, Object arg0, Object arg1, Object arg2)
        {
            string lMessage = null;
            if (!mInDesignMode)
            {
                lMessage = string.Format(format, arg0, arg1, arg2);
                NotifyStatus(StatusLevel.Essential, lMessage);
            }
        }
        public static void StatusEssentialFormat(String format, Object arg0, Object arg1)
        {
            string lMessage = null;
            if (!mInDesignMode)
            {
                lMessage = string.Format(format, arg0, arg1);
                NotifyStatus(StatusLevel.Essential, lMessage);
            }
        }
        public static void StatusEssentialFormat(IFormatProvider provider, string format, params object[] args)
        {
            string lMessage = null;
            if (!mInDesignMode)
            {
                lMessage = string.Format(provider, format, args);
                NotifyStatus(StatusLevel.Essential, lMessage);
            }
        }
        public static void StatusEssentialFormat(String format, params object[] args)
        {
            string lMessage = null;
            if (!mInDesignMode)
            {
                lMessage = string.Format(format, args);
                NotifyStatus(StatusLevel.Essential, lMessage);
            }
        }
        public static void StatusEssentialFormat(String format, Object arg0)
        {
            string lMessage = null;
            if (!mInDesignMode)
            {
                lMessage = string.Format(format, arg0);
                NotifyStatus(StatusLevel.Essential, lMessage);
            }
        }

        /// <summary>
        /// Tagged StatusLevel.Warning; the text is built the same way as for StatusInfo.
        /// </summary>
        public static void StatusWarning(Object message)
        {
            string lMessage = null;
            if (!mInDesignMode)
            {
                lMessage = message.ToString();
                NotifyStatus(StatusLevel.Warning, lMessage);
            }
        }
        public static void StatusWarningFormat(String format, Object arg0, Object arg1, Object arg2)
        {
            string lMessage = null;
            if (!mInDesignMode)
            {
                lMessage = string.Format(format, arg0, arg1, arg2);
                NotifyStatus(StatusLevel.Warning, lMessage);
            }
        }
        public static void StatusWarningFormat(String format, Object arg0, Object arg1)
        {
            string lMessage = null;
            if (!mInDesignMode)
            {
                lMessage = string.Format(format, arg0, arg1);
                NotifyStatus(StatusLevel.Warning, lMessage);
            }
        }
        public static void StatusWarningFormat(IFormatProvider provider, string format, params object[] args)
        {
            string lMessage = null;
            if (!mInDesignMode)
            {
                lMessage = string.Format(provider, format, args);
                NotifyStatus(StatusLevel.Warning, lMessage);
            }
        }
        public static void StatusWarningFormat(String format, params object[] args)
        {
            string lMessage = null;
            if (!mInDesignMode)
            {
                lMessage = string.Format(format, args);
                NotifyStatus(StatusLevel.Warning, lMessage);
            }
        }
        public static void StatusWarningFormat(String format, Object arg0)
        {
            string lMessage = null;
            if (!mInDesignMode)
            {
                lMessage = string.Format(format, arg0);
                NotifyStatus(StatusLevel.Warning, lMessage);
            }
        }

        /// <summary>
        /// Tagged StatusLevel.Error; the method only passes the text on and returns, leaving any
        /// reaction to whatever NotifyStatus does with it.
        /// </summary>
        public static void StatusError(Object message)
        {
            string lMessage = null;
            if (!mInDesignMode)
            {
                lMessage = message.ToString();
                NotifyStatus(StatusLevel.Error, lMessage);
            }
        }
        public static void StatusErrorFormat(String format, Object arg0, Object arg1, Object arg2)
        {
            string lMessage = null;
            if (!mInDesignMode)
            {
                lMessage = string.Format(format, arg0, arg1, arg2);
                NotifyStatus(StatusLevel.Error, lMessage);
            }
        }
        public static void StatusErrorFormat(String format, Object arg0, Object arg1)
        {
            string lMessage = null;
            if (!mInDesignMode)
            {
                lMessage = string.Format(format, arg0, arg1);
                NotifyStatus(StatusLevel.Error, lMessage);
            }
        }
        public static void StatusErrorFormat(IFormatProvider provider, string format, params object[] args)
        {
            string lMessage = null;
            if (!mInDesignMode)
            {
                lMessage = string.Format(provider, format, args);
                NotifyStatus(StatusLevel.Error, lMessage);
            }
        }
        /// <summary>
        /// params lets callers pass any number of values; with zero values, a format containing {0}
        /// throws FormatException.
        /// </summary>
        public static void StatusErrorFormat(String format, params object[] args)
        {
            string lMessage = null;
            if (!mInDesignMode)
            {
                lMessage = string.Format(format, args);
                NotifyStatus(StatusLevel.Error, lMessage);
            }
        }
        public static void StatusErrorFormat(String format, Object arg0)
        {
            string lMessage = null;
            if (!mInDesignMode)
            {
                lMessage = string.Format(format, arg0);
                NotifyStatus(StatusLevel.Error, lMessage);
            }
        }


    // Public properties:



        // MessageHandler parsing related state:
        // -------------------------------------

        private static string mPreParseError = null;

        /// <summary>
        /// Reads a static field, so every instance returns the same value, null until something
        /// assigns it.
        /// </summary>
        public string PreParseError { get { return mPreParseError; } }


    // Public events:


        // MessageHandler Status event related members:
        // --------------------------------------------

        public event StatusEventHandler Status;

        protected void raise_Status(System.Object sender, StatusEventArgs e)
        {
            StatusEventHandler lEventHandler;
            // Copying the event's delegate into a local before the null test means an unsubscribe
            // on another thread cannot null it between the test and the call, because delegates
            // are immutable.
            lEventHandler = this.Status;

            // With no subscribers the event is simply dropped; with several, the multicast
            // delegate calls them in subscription order and an exception from one stops the rest.
            if (!System.Object.ReferenceEquals(lEventHandler, null))
                lEventHandler(sender, e);
        }

        public unsafe void OnStatus(StatusLevels level, std.NativeBuffer* message)
        {
            string lMessageText = null;

            if (!mInDesignMode)
            {
                // The native buffer is turned into a managed string before any event is raised, so
                // subscribers never touch native memory and the text stays valid after the
                // callback returns.
                lMessageText = new string(NativeModule.GetStringBuffer(message));
                // The native StatusLevels value is cast to the managed StatusLevel by its
                // underlying number, so the two enums must keep matching values.
                raise_Status(this, new StatusEventArgs((StatusLevel)level, lMessageText));
            }
        }


        // MessageHandler Progress event related members:
        // ----------------------------------------------
        public event ProgressEventHandler Progress;

        protected void raise_Progress(System.Object sender, ProgressEventArgs e)
        {
            ProgressEventHandler lEventHandler;
            lEventHandler = this.Progress;
            // Same copy-then-test pattern as raise_Status.
            if (!System.Object.ReferenceEquals(lEventHandler, null))
                lEventHandler(sender, e);
        }

        public void OnProgress(short progress)
        {
            if (!mInDesignMode)
            {
                // No conversion is needed here: the short arrives by value from the native
                // callback and is passed on as it is.
                raise_Progress(this, new ProgressEventArgs(progress));
            }
        }


        // MessageHandler Debug event related members:
        // -------------------------------------------

        public event DebugEventHandler Debug;

        protected void raise_Debug(System.Object sender, DebugEventArgs e)
        {
            DebugEventHandler lEventHandler;
            lEventHandler = this.Debug;

            // Same copy-then-test pattern; a subscriber that throws sends the exception back
            // through OnDebug to its caller.
            if (!System.Object.ReferenceEquals(lEventHandler, null))
                lEventHandler(sender, e);
        }

        public unsafe void OnDebug(DebugLevels level, std.NativeBuffer* message)
        {
            string lMessageText = null;

            // Unlike the static debug helpers, this callback tests only the design-mode flag, not
            // IsNativeReady.
            if (!mInDesignMode)
            {
                lMessageText = new string(NativeModule.GetStringBuffer(message));
                // The DebugLevels value is cast to DebugLevel by number, and sender is this
                // handler rather than the native wrapper that forwarded the call.
                raise_Debug(this, new DebugEventArgs((DebugLevel)level, lMessageText));
            }
        }

    // Constructors and destructors:
    // -----------------------------
        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            // The native handler is released only on an explicit Dispose. No finalizer
            // calls Dispose(false), so a handler that is never disposed is not freed by this
            // path.
            if (disposing)
            {
                // Destructor is being called explicitly.

                ReleaseUnmanaged();
            }
        }

        public void Dispose()
        {
            // Dispose(true) does the releasing; SuppressFinalize then keeps any finalizer from
            // running for an instance already cleaned up.
            this.Dispose(true);
            System.GC.SuppressFinalize(this);    
        }

    // Private data:
    // -------------
        private unsafe CUnmanagedEngineObserver* mEngineObserver = null;
        /// <summary>
        /// This pointer is reset to null once it is freed, so a second Dispose frees nothing.
        /// </summary>
        private unsafe CUnmanagedMessageHandler* mUnmanaged = null;
        
        private unsafe void ReleaseUnmanaged()
        {
            // The native handler is released first, then the observer handle, then the instance is
            // removed from the live-handler list. Each pointer is set to null after its release,
            // so a second call skips both frees.
            if (mUnmanaged != null)
            {
                // The 1u flag is passed unchanged to the native free routine.
                NativeModule.FreeMessageHandler(mUnmanaged, 1u);
                mUnmanaged = null;
            }
            if (mEngineObserver != null)
            {
                // The stored pointer holds a GCHandle's IntPtr rather than an object address, so
                // it is turned back into a GCHandle and freed; after this the observer can be
                // collected if nothing else refers to it.
                GCHandle.FromIntPtr((IntPtr)mEngineObserver).Free();
                mEngineObserver = null;
            }
            // The removal runs on every call, repeats included; the lock is on the collection
            // itself, so it serializes with any other code that locks mLiveHandlers.
            lock (mLiveHandlers)
            {
                mLiveHandlers.Remove(this);
            }
        }
    }


}
