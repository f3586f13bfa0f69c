/*
 * Declares three int-backed enumerations in which every member carries an explicit number, so each
 * name stays bound to the same integer whatever the member order. DebugLevel and StatusLevel each
 * run from 0 through 4, with All as the highest value. GroupEnum splits its members into separate
 * numbered blocks with gaps between them.
 */
namespace TELDEDOR.HostTools.Common.EngineFrameworkClr
{
    /// <summary>
    /// The values 0 to 4 are contiguous; casting an int outside that range gives an unnamed value
    /// rather than throwing.
    /// </summary>
    public enum DebugLevel : int
    {
        EntryExit = 0,
        Parameter = 1,
        Enhanced = 2,
        Basic = 3,
        All = 4,
    }

    public enum GroupEnum : int
    {
        /// <summary>
        /// The library members fill 0 through 44 without gaps, so an entry appended after the last
        /// one would take 45.
        /// </summary>
        GROUP_ENUM_PTTRANSPORT_LIB = 0,
        GROUP_ENUM_UENERGY_LIB = 1,
        GROUP_ENUM_CMDLINE_LIB = 2,
        GROUP_ENUM_A11EPROMCFGRW_LIB = 3,
        GROUP_ENUM_CNDTEXT_LIB = 4,
        GROUP_ENUM_CONFIGTOOLSCOREFRAMEWORK_LIB = 5,
        GROUP_ENUM_CONFIGFWMANAGED_LIB = 6,
        GROUP_ENUM_CURATORLIBRARY_LIB = 7,
        GROUP_ENUM_CURATORWR_LIB = 8,
        GROUP_ENUM_E2_LIB = 9,
        GROUP_ENUM_FLASH_LIB = 10,
        GROUP_ENUM_HYDTEXT_LIB = 11,
        GROUP_ENUM_PSHELP_LIB = 12,
        GROUP_ENUM_SQLITEMETADATAPROVIDER_LIB = 13,
        GROUP_ENUM_TESTE2_LIB = 14,
        GROUP_ENUM_TESTFLASH_LIB = 15,
        GROUP_ENUM_TESTENGINE_LIB = 16,
        GROUP_ENUM_VLINTLIBRARY_LIB = 17,
        GROUP_ENUM_NVSENGINE_LIB = 18,
        GROUP_ENUM_BCCMDTRANS_LIB = 19,
        GROUP_ENUM_CHUNKSIOIMPL_LIB = 20,
        GROUP_ENUM_KEYFILE_LIB = 21,
        GROUP_ENUM_SPIUNLOCK_LIB = 22,
        GROUP_ENUM_HCITRANSPORT_LIB = 23,
        GROUP_ENUM_PUNITEST_LIB = 24,
        GROUP_ENUM_UNIPSLIB_LIB = 25,
        GROUP_ENUM_HYDPARSER_LIB = 26,
        GROUP_ENUM_PTAP_LIB = 27,
        GROUP_ENUM_UNITEST_LIB = 28,
        GROUP_ENUM_UNITESTHYD_LIB = 29,
        GROUP_ENUM_COEXVALIDATOR_LIB = 30,
        GROUP_ENUM_DFUIMAGE_LIB = 31,
        GROUP_ENUM_HYDPROTOCOLS_LIB = 32,
        GROUP_ENUM_FSIF_LIB = 33,
        GROUP_ENUM_HYDEEPROM_LIB = 34,
        GROUP_ENUM_HCIPACKER_LIB = 35,
        GROUP_ENUM_ACLENGINE_LIB = 36,
        GROUP_ENUM_ACCMD_LIB = 37,
        GROUP_ENUM_DFUENGINE_LIB = 38,
        GROUP_ENUM_UEOTAUIMG_LIB = 39,
        GROUP_ENUM_UCI_PACKER_LIB = 40,
        GROUP_ENUM_UCI_TRANSACTION_LIB = 41,
        GROUP_ENUM_FASTPIPEENGINE_LIB = 42,
        GROUP_ENUM_SECUREKEYENGINE_LIB = 43,
        GROUP_ENUM_UENERGY_DEVICE_LIB = 44,
        /// <summary>
        /// A second block starts at 100, which leaves 45 to 99 unnamed; 120 and 121 below form a
        /// third block.
        /// </summary>
        GROUP_ENUM_APPLICATION = 100,
        GROUP_ENUM_PTTRANS_PLUGIN = 101,
        GROUP_ENUM_TEST_CODE = 102,
        GROUP_ENUM_UTILITY = 103,
        GROUP_ENUM_RSVD_ALL = 120,
        GROUP_ENUM_RSVD_LOCAL = 121,
    }

    /// <summary>
    /// This has the same 0 to 4 shape as DebugLevel, with All = 4 as the highest value.
    /// </summary>
    public enum StatusLevel : int
    {
        Info = 0,
        Essential = 1,
        Warning = 2,
        Error = 3,
        All = 4,
    }
}
