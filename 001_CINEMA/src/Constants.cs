/*
 * Declares further Int32 code sets for map images, net attachment, rectangle fills, and several
 * class and database options. Each set is a run of consecutive values starting at 0, and each
 * value is a single code rather than a bit flag.
 */
using System;

namespace CINEMA
{

    /// <summary>
    /// These are written in hex but are not flags: ITP_NODE | ITP_BITMAP gives 3, the code of
    /// ITP_NET, so compare image types by equality.
    /// </summary>
    public class MapImageType
    {
        public const Int32 ITP_UNKNOWN      = 0x0000;
        public const Int32 ITP_NODE         = 0x0001;
        public const Int32 ITP_BITMAP       = 0x0002;
        public const Int32 ITP_NET          = 0x0003;
        public const Int32 ITP_ATTACH       = 0x0004;
        public const Int32 ITP_HIERARCHY    = 0x0005;
        public const Int32 ITP_GOTO         = 0x0006;
        public const Int32 ITP_TEXT         = 0x0007;
        public const Int32 ITP_LINE         = 0x0008;
        public const Int32 ITP_SHAPE        = 0x0009;
        public const Int32 ITP_RECT         = 0x000A;
    }

    public class MapNetAttacheType
    {
        public const Int32 MNAT_NONE        = 0x0000;
        public const Int32 MNAT_HIERARCHY   = 0x0001;
        public const Int32 MNAT_NODE        = 0x0002;
        public const Int32 MNAT_SUBTYPE     = 0x0003;
    }

    /// <summary>
    /// MRF_CLEAR is 0, so an Int32 fill value left at its default reads as MRF_CLEAR.
    /// </summary>
    public class MapRectFill
    {
        public const Int32 MRF_CLEAR        = 0x0000;
        public const Int32 MRF_SOLID        = 0x0001;
        public const Int32 MRF_CROSS        = 0x0002;
        public const Int32 MRF_DIAGCROSS    = 0x0003;
        public const Int32 MRF_BDIAGONAL    = 0x0004;
        public const Int32 MRF_FDIAGONAL    = 0x0005;
        public const Int32 MRF_VERTICAL     = 0x0006;
        public const Int32 MRF_HORIZONTAL   = 0x0007;
    }

    /// <summary>
    /// CLCUSTOM_REMOVESUBNODES_CLASS takes the zero value, with the explicit yes and no choices at
    /// 1 and 2.
    /// </summary>
    public class _CLC_RemoveSubnodes
    {
        public const Int32 CLCUSTOM_REMOVESUBNODES_CLASS   =  0;
        public const Int32 CLCUSTOM_REMOVESUBNODES_YES     =  1;
        public const Int32 CLCUSTOM_REMOVESUBNODES_NO      =  2;
    }

    public class _CL_PROPERTY_RATING_TYPES
    {
        public const Int32 CLPROP_RATING_MO             = 0;
        public const Int32 CLPROP_RATING_PATH           = 1;
    }

    public class _CL_MENUHIDE_TYPES
    {
        public const Int32 CLMHT_NONE	                = 0;
        public const Int32 CLMHT_HIDE	                = 1;
        public const Int32 CLMHT_SHOW	                = 2;
    }

    public class _CL_MACADDR_CONFIGURATIONS
    {
        public const Int32 CLMACADDR_NOT_UNIQUE	        = 0;
        public const Int32 CLMACADDR_USED_ONCE	        = 1;
    }

    /// <summary>
    /// Status codes run from 0 to 4 in steps of one, with MSCS_USER as the zero value.
    /// </summary>
    public class _CL_MACRO_SUBTYPE_CONFIG_STATUS
    {
        public const Int32 MSCS_USER                     = 0;
        public const Int32 MSCS_COPY                     = 1;
        public const Int32 MSCS_IMPORT                   = 2;
        public const Int32 MSCS_INTALL                   = 3;
        public const Int32 MSCS_UPGRADE                  = 4;
    }

    public class _DBS_Function
    {
        public const Int32 DBS_NONE                     = 0;
        public const Int32 DBS_VERIFY                   = 1;
        public const Int32 DBS_TEST                     = 2;
    }

}
