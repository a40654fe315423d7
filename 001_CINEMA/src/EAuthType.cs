/*
 * Integer codes held as public constants; the values run 1, 2 and 4, then 5 to 9, so no constant
 * here has the value 3.
 */
namespace CINEMA
{
    public class EAuthType
    {
        public const int PV_SNMPV1 = 1;
        public const int PV_SNMPV2 = 2;
        public const int PV_SNMPV3 = 4;
        public const int PV_HTTPS = 5 ;
        public const int PV_FTP = 6;
        public const int PV_TELNET = 7;
        public const int PV_WINNET = 8;
        public const int PV_SSH = 9;
    }
}
