/*
 * Checks UeOtauImg's supported OTAU version range of 5 to 7, the lookup of image type, size and
 * offset for each version, and the errors that Initialise and AddSharedDataSection report for
 * input they reject.
 */
using TELDEDOR.HostTools.UeOtauImgClr;
using Xunit;

public class UeOtauImgTests
{
    [Fact]
    public void VersionRangeAndOffsetsForTheSettingsDialog()
    {
        Assert.Equal(5, UeOtauImg.GetMinDranebexOtauVersion());
        Assert.Equal(7, UeOtauImg.GetMaxDranebexOtauVersion());
        UeOtauImg.ImageType type = UeOtauImg.ImageType.UNSUPPORTED;
        uint size = 0, offset = 0;
        Assert.True(UeOtauImg.GetDranebexOtauOffsets(7, ref type, ref size, ref offset));
        Assert.Equal(UeOtauImg.ImageType.FLASH, type);
        Assert.Equal(0x1E000u, size);
        Assert.Equal(0x1000u, offset);
        // Version 8 is past the maximum, so the lookup fails and resets type to UNSUPPORTED even
        // though version 7 had set it to FLASH.
        Assert.False(UeOtauImg.GetDranebexOtauOffsets(8, ref type, ref size, ref offset));
        Assert.Equal(UeOtauImg.ImageType.UNSUPPORTED, type);
    }

    [Fact]
    public void InitialiseInRangeBuildsAndOutOfRangeTellsWhy()
    {
        UeOtauImg image = new UeOtauImg();
        Assert.True(image.Initialise(6, 0x100, 0x1000, UeOtauImg.ImageType.FLASH));
        Assert.True(image.AddSharedDataSection());

        Assert.False(image.Initialise(9, 0x100, 0x1000, UeOtauImg.ImageType.FLASH));
        Assert.Equal("OTAU version 9 is not supported (supported: 5 to 7)", image.GetLastError());
        // Version 5 is in range but is rejected for FLASH, so the image type is checked against
        // the version as well.
        Assert.False(image.Initialise(5, 0x100, 0x1000, UeOtauImg.ImageType.FLASH));
        Assert.Equal("OTAU version 5 images are kept in EEPROM, not FLASH", image.GetLastError());
        // Moving the application to word 0x110 leaves too little room before it for the 25 words
        // of shared data, which fit when it sat at 0x1000.
        Assert.True(image.Initialise(5, 0x100, 0x110, UeOtauImg.ImageType.EEPROM));
        Assert.False(image.AddSharedDataSection());
        Assert.Equal("The shared data (25 words) does not fit before the application at word 0x110", image.GetLastError());
    }
}
