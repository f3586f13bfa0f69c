/*
 * Wraps a native OTAU image object held through a pointer, passing each call on to NativeModule.
 * The constructor creates the native object, and every instance method hands that pointer to the
 * matching native function. Failures come back as false, with the reason kept natively and read
 * through GetLastError. Static members ask for the supported version range and the application
 * layout without needing an instance.
 */
namespace TELDEDOR.HostTools.UeOtauImgClr
{
    public unsafe class UeOtauImg
    {
        /// <summary>
        /// Created in the constructor, then passed on every instance call.
        /// </summary>
        private CUeOtauImg* mpUeOtauImg;

        public static ushort CURRENT_APP_ID_DEFAULT = 1;

        public UeOtauImg()
        {
            mpUeOtauImg = NativeModule.CUeOtauImgNew();
        }

        /// <summary>
        /// Values are cast by integer to CUeOtauImg.ImageType, so each number must match its native
        /// counterpart.
        /// </summary>
        public enum ImageType : int
        {
            EEPROM = 0,
            FLASH = 1,
            UNSUPPORTED = 2,
        }

        public enum SharedDataItem : int
        {
            CUR_APP = 0,
            DEVICE_NAME = 1,
            AUTH_KEY = 2,
            APP_TABLE = 3,
        }

        /// <summary>
        /// The version is expected to lie between GetMinDranebexOtauVersion and
        /// GetMaxDranebexOtauVersion; on false, GetLastError gives the reason.
        /// </summary>
        public bool Initialise(ushort aDranebexOtauVersion, uint aDataOffsetWords, uint aAppOffsetWords, UeOtauImg.ImageType aImageType)
        {
            // The image type crosses by integer value, e.g. FLASH goes to the native type as 1.
            return NativeModule.CUeOtauImgInitialise(mpUeOtauImg, aDranebexOtauVersion, aDataOffsetWords, aAppOffsetWords, (CUeOtauImg.ImageType)aImageType);
        }

        public bool AddSharedDataSection()
        {
            return NativeModule.CUeOtauImgAddSharedDataSection(mpUeOtauImg);
        }

        public string GetLastError()
        {
            // Copies the characters of the native error string into a new managed string.
            return new string(NativeModule.StdStringCStr(NativeModule.CUeOtauImgGetLastError(mpUeOtauImg)));
        }

        public static ushort GetMaxDranebexOtauVersion()
        {
            return NativeModule.CUeOtauImgGetMaxDranebexOtauVersion();
        }

        /// <summary>
        /// Where an image of the OTAU version keeps its application; false for a version out of
        /// range.
        /// </summary>
        public static bool GetDranebexOtauOffsets(ushort aDranebexOtauVersion, ref UeOtauImg.ImageType aImageType, ref uint aAppSizeBytes, ref uint aAppOffsetBytes)
        {
            CUeOtauImg.ImageType lType;
            // The size and offset are written by the native call itself, even when it returns
            // false.
            bool s = NativeModule.CUeOtauImgGetDranebexOtauOffsets(aDranebexOtauVersion, out lType, out aAppSizeBytes, out aAppOffsetBytes);
            // Converted back by integer value, e.g. native 0 becomes EEPROM.
            aImageType = (UeOtauImg.ImageType)lType;
            return s;
        }

        public static ushort GetMinDranebexOtauVersion()
        {
            return NativeModule.CUeOtauImgGetMinDranebexOtauVersion();
        }
    }
}
