/*
 * Column positions for the chip and key tables, numbered from zero in declaration order.
 */
namespace TELDEDOR.HostTools.ConfigApp
{

    #region Column index constants

    public enum ChipColumn
    {
        Name = 0,
        Version,
        DateReleased,
        Description
    }

    public enum KeyColumn
    {
        Name = 0,
        ProgId,
        PSID
    }

    #endregion
}
