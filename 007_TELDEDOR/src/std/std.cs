namespace std
{
    internal unsafe struct NativeCopyable
    {
        /// <summary>
        /// Copy-assigns through NativeModule; both pointers must refer to live native objects.
        /// </summary>
        public static void CopyFrom(NativeCopyable* s, NativeCopyable* t)
        {
            NativeModule.CopyAssign(s, t);
        }
    }

    internal unsafe struct NativeMovable
    {
        public static void MoveFrom(NativeMovable* s, NativeMovable* t)
        {
            NativeModule.MoveAssign(s, t);
        }
    }
}
