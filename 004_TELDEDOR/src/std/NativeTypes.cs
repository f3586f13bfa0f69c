/*
 * Static helpers take raw pointers to these structs and pass each copy or destroy request straight
 * to NativeModule, so every call needs an unsafe context.
 */
using System.Runtime.InteropServices;

namespace std
{
    /// <summary>
    /// Size = 28 reserves a 28-byte block even though no fields are declared, so a copy by value
    /// moves that whole block.
    /// </summary>
    [StructLayout(LayoutKind.Sequential, Size = 28)]
    public struct NativeBuffer
    {
        public static unsafe void CopyConstruct(NativeBuffer* target, NativeBuffer* source)
        {
            NativeModule.AssignString(target, source);
        }

        public static unsafe void Destruct(NativeBuffer* target)
        {
            NativeModule.DestroyString(target);
        }
    }

    internal struct NativeValue
    {
        public static unsafe void CopyConstructValue(NativeValue* target, NativeValue* source)
        {
            NativeModule.CopyValue(target, source);
        }
    }

    internal struct NativeSlot
    {
        public static unsafe void CopyConstructSlot(NativeSlot* target, NativeSlot* source)
        {
            NativeModule.AssignWideString(target, source);
        }
    }
}
