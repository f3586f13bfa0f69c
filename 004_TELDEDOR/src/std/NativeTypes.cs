using System.Runtime.InteropServices;

namespace std
{
    /// <summary>
    /// The fixed 28-byte size must match the native string object's layout, because instances are
    /// created and destroyed only through native helpers.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Size = 28)]
    public struct NativeBuffer
    {
        public static unsafe void CopyConstruct(NativeBuffer* target, NativeBuffer* source)
        {
            Module1.AssignString(target, source);
        }

        public static unsafe void Destruct(NativeBuffer* target)
        {
            Module1.DestroyString(target);
        }
    }

    internal struct NativeValue
    {
        public static unsafe void CopyConstructValue(NativeValue* target, NativeValue* source)
        {
            Module1.CopyValue(target, source);
        }
    }

    internal struct NativeSlot
    {
        public static unsafe void CopyConstructSlot(NativeSlot* target, NativeSlot* source)
        {
            Module1.AssignWideString(target, source);
        }
    }
}
