using System;
using System.Runtime.InteropServices;
using std;
using TELDEDOR.HostTools.Common.EngineFrameworkClr;

/// <summary>
/// The helpers that the framework's managed wrappers call on their native objects. A native
/// string buffer holds, at its start, a pointer to its NUL-terminated UTF-16 text; a native
/// message handler pointer is the handle of the CUnmanagedMessageHandler it stands for.
/// </summary>
public static unsafe class NativeModule
{
    public static bool IsNativeReady()
    {
        return true;
    }

    public static char* GetStringBuffer(NativeBuffer* buffer)
    {
        return *(char**)buffer;
    }

    public static void AssignString(NativeBuffer* target, NativeBuffer* source)
    {
        if (target == source)
        {
            return;
        }
        DestroyString(target);
        char* lText = GetStringBuffer(source);
        if (lText != null)
        {
            *(IntPtr*)target = Marshal.StringToHGlobalUni(new string(lText));
        }
    }

    public static void DestroyString(NativeBuffer* target)
    {
        Marshal.FreeHGlobal(*(IntPtr*)target);
        *(IntPtr*)target = IntPtr.Zero;
    }

    public static void* FreeMessageHandler(CUnmanagedMessageHandler* handler, uint flags)
    {
        GCHandle lHandle = GCHandle.FromIntPtr((IntPtr)handler);
        ((CUnmanagedMessageHandler)lHandle.Target).Dispose();
        lHandle.Free();
        return null;
    }

    internal static void CopyValue(NativeValue* target, NativeValue* source)
    {
        *target = *source;
    }

    internal static void AssignWideString(NativeSlot* target, NativeSlot* source)
    {
        *target = *source;
    }
}
