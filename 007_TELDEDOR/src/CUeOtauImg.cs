using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;

/// <summary>
/// The builder of an over-the-air update (OTAU) image: for an OTAU version in the supported range
/// it knows where the image keeps its shared data and its application, and collects the sections
/// added to the image. A failed call leaves its reason as the last error.
/// </summary>
public class CUeOtauImg : IDisposable
{
    /// <summary>Where the image is kept; the values match UeOtauImg.ImageType.</summary>
    public enum ImageType
    {
        EEPROM = 0,
        FLASH = 1,
        UNSUPPORTED = 2,
    }

    /// <summary>The layout of each supported OTAU version: image type, application size and offset in bytes.</summary>
    private static readonly Dictionary<ushort, Tuple<ImageType, uint, uint>> mLayouts = new Dictionary<ushort, Tuple<ImageType, uint, uint>>
    {
        { 5, Tuple.Create(ImageType.EEPROM, 0x8000u, 0x2000u) },
        { 6, Tuple.Create(ImageType.FLASH, 0x1C000u, 0x2000u) },
        { 7, Tuple.Create(ImageType.FLASH, 0x1E000u, 0x1000u) },
    };

    public const ushort MinVersion = 5;
    public const ushort MaxVersion = 7;

    /// <summary>The shared data section: the current application, the device name, the authentication key and the application table.</summary>
    private static readonly int[] mSharedDataItemWords = { 1, 10, 8, 6 };

    private uint mDataOffsetWords;
    private uint mAppOffsetWords;
    private ImageType mImageType = ImageType.UNSUPPORTED;
    private IntPtr mLastError = Marshal.StringToHGlobalUni(string.Empty);

    /// <summary>The last error as a NUL-terminated UTF-16 text that lives until the next error.</summary>
    public IntPtr LastError
    {
        get { return mLastError; }
    }

    private bool Fail(string reason)
    {
        Marshal.FreeHGlobal(mLastError);
        mLastError = Marshal.StringToHGlobalUni(reason);
        return false;
    }

    public static bool GetOffsets(ushort version, out ImageType type, out uint appSizeBytes, out uint appOffsetBytes)
    {
        Tuple<ImageType, uint, uint> lLayout;
        bool lKnown = mLayouts.TryGetValue(version, out lLayout);
        type = lKnown ? lLayout.Item1 : ImageType.UNSUPPORTED;
        appSizeBytes = lKnown ? lLayout.Item2 : 0;
        appOffsetBytes = lKnown ? lLayout.Item3 : 0;
        return lKnown;
    }

    public bool Initialise(ushort version, uint dataOffsetWords, uint appOffsetWords, ImageType imageType)
    {
        ImageType lType;
        uint lSize, lOffset;
        if (!GetOffsets(version, out lType, out lSize, out lOffset))
        {
            return Fail(string.Format("OTAU version {0} is not supported (supported: {1} to {2})", version, MinVersion, MaxVersion));
        }
        if (imageType != lType)
        {
            return Fail(string.Format("OTAU version {0} images are kept in {1}, not {2}", version, lType, imageType));
        }
        if (appOffsetWords <= dataOffsetWords)
        {
            return Fail("The application must follow the shared data");
        }
        mDataOffsetWords = dataOffsetWords;
        mAppOffsetWords = appOffsetWords;
        mImageType = imageType;
        return true;
    }

    /// <summary>Adds the shared data section at the data offset; it must fit before the application.</summary>
    public bool AddSharedDataSection()
    {
        if (mImageType == ImageType.UNSUPPORTED)
        {
            return Fail("The image is not initialised");
        }
        int lWords = 0;
        foreach (int lItemWords in mSharedDataItemWords)
        {
            lWords += lItemWords;
        }
        if (mDataOffsetWords + lWords > mAppOffsetWords)
        {
            return Fail(string.Format("The shared data ({0} words) does not fit before the application at word 0x{1:X}", lWords, mAppOffsetWords));
        }
        return true;
    }

    public void Dispose()
    {
        Marshal.FreeHGlobal(mLastError);
        mLastError = IntPtr.Zero;
    }
}
