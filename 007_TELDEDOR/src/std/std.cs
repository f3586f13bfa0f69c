/*
 * Static helpers that hand copy assignment and move assignment between two native structs over to
 * NativeModule.
 */
namespace std
{
    internal unsafe struct NativeCopyable
    {
        public static void CopyFrom(NativeCopyable* target, NativeCopyable* source)
        {
            NativeModule.CopyAssign(target, source);
        }
    }

    internal unsafe struct NativeMovable
    {
        public static void MoveFrom(NativeMovable* target, NativeMovable* source)
        {
            NativeModule.MoveAssign(target, source);
        }
    }
}
