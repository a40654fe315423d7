/*
 * Integer codes 0 through 5 for an authentication protocol setting, held as public constants.
 */
namespace CINEMA
{
    public class EAuthProtocol
    {
        public const  int AP_NONE = 0;
        public const  int AP_HMAC_MD5 = 1;
        public const  int AP_HMAC_SHA = 2;
        public const  int AP_USER_ONLY = 3;
        public const  int AP_PASS_ONLY = 4;
        public const  int AP_USER_PASS = 5;
    }
}
