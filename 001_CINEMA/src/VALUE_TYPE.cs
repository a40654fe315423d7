/*
 * Lists value-type codes as Int32 constants, starting with VT_GENERIC at 1. No constant takes 0,
 * and none takes 0x000A to 0x000F.
 */
using System;

namespace CINEMA
{
    public class VALUE_TYPE
    {
        public const Int32 VT_GENERIC           = 0x0001;
        public const Int32 VT_MIBVAR            = 0x0002;
        public const Int32 VT_MIBVARSUM         = 0x0003;
        public const Int32 VT_MIBVARDELTA       = 0x0004;
        public const Int32 VT_RELATION          = 0x0005;
        public const Int32 VT_SPEEDVALUE        = 0x0006;
        /// <summary>
        /// VT_DUPLEXVALUE and VT_PROPERTYVALUE both equal 7, so a stored 7 cannot show which of the
        /// two was meant.
        /// </summary>
        public const Int32 VT_DUPLEXVALUE       = 0x0007;
        public const Int32 VT_PROPERTYVALUE     = 0x0007;
        public const Int32 VT_RESPONSETIME      = 0x0008;
        public const Int32 VT_TIMESTAMP         = 0x0009;
        public const Int32 VT_GENERIC_STRING    = 0x0010;
        public const Int32 VT_MAPPED_INT        = 0x0011;
        public const Int32 VT_PROPERTY_RATE     = 0x0012;
        public const Int32 VT_PROPERTY_SUM      = 0x0013;
        public const Int32 VT_PROPERTY_INT      = 0x0014;
        public const Int32 VT_PROPERTY_STR      = 0x0015;
        public const Int32 VT_AVAILABILITY      = 0x0016;
    }
}
