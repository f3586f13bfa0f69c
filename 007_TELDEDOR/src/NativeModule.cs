using System;
using System.Runtime.InteropServices;
using std;

/// <summary>
/// The calls that UeOtauImg makes on its builder. A builder pointer is the handle of the
/// CUeOtauImg it stands for; a string pointer is its NUL-terminated UTF-16 text.
/// </summary>
internal static unsafe class NativeModule
{
    internal static CUeOtauImg* CUeOtauImgNew()
    {
        return (CUeOtauImg*)GCHandle.ToIntPtr(GCHandle.Alloc(new CUeOtauImg()));
    }

    private static CUeOtauImg Builder(CUeOtauImg* image)
    {
        return (CUeOtauImg)GCHandle.FromIntPtr((IntPtr)image).Target;
    }

    internal static bool CUeOtauImgInitialise(CUeOtauImg* image, ushort version, uint dataOffsetWords, uint appOffsetWords, CUeOtauImg.ImageType type)
    {
        return Builder(image).Initialise(version, dataOffsetWords, appOffsetWords, type);
    }

    internal static bool CUeOtauImgAddSharedDataSection(CUeOtauImg* image)
    {
        return Builder(image).AddSharedDataSection();
    }

    internal static void* CUeOtauImgGetLastError(CUeOtauImg* image)
    {
        return (void*)Builder(image).LastError;
    }

    internal static char* StdStringCStr(void* text)
    {
        return (char*)text;
    }

    internal static ushort CUeOtauImgGetMaxDranebexOtauVersion()
    {
        return CUeOtauImg.MaxVersion;
    }

    internal static ushort CUeOtauImgGetMinDranebexOtauVersion()
    {
        return CUeOtauImg.MinVersion;
    }

    internal static bool CUeOtauImgGetDranebexOtauOffsets(ushort version, out CUeOtauImg.ImageType type, out uint appSizeBytes, out uint appOffsetBytes)
    {
        return CUeOtauImg.GetOffsets(version, out type, out appSizeBytes, out appOffsetBytes);
    }

    internal static void CopyAssign(NativeCopyable* target, NativeCopyable* source)
    {
        *target = *source;
    }

    internal static void MoveAssign(NativeMovable* target, NativeMovable* source)
    {
        *target = *source;
    }
}
