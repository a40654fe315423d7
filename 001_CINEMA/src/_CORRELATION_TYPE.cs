/*
 * Integer codes for five correlation kinds, with zero meaning no correlation.
 */
namespace CINEMA
{
    public class _CORRELATION_TYPE
    {
        public const int CORR_NONE = 0;
        public const int CORR_RULE = 1;
        public const int CORR_FUNCTION = 2;
        public const int CORR_VALUE = 3;
        public const int CORR_OBJECT = 4;
    }
}
