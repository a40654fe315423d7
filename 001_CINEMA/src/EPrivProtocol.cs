/*
 * Integer codes 0 to 5; codes 3 to 5 use the same suffixes and numbers as in EAuthProtocol.
 */
namespace CINEMA
{
    public class EPrivProtocol
    {
        public const int PP_NONE = 0;
        public const int PP_CBC_DES = 1;
        public const int PP_CFB_AES128 = 2;
        public const int PP_USER_ONLY = 3;
        public const int PP_PASS_ONLY = 4;
        public const int PP_USER_PASS = 5;
    }
}
