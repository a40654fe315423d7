/*
 * Six function-type codes numbered 0 to 5; being plain int constants, nothing limits a variable to
 * that range.
 */
namespace CINEMA 
{
    public class _CORR_FUNCTION_TYPE
    {
        public const int CFT_ELEMENTS = 0;
        public const int CFT_SUBORDINATE = 1;
        public const int CFT_STATUS_POLLS = 2;
        public const int CFT_ALL_POLLS = 3;
        public const int CFT_ALL_MO = 4;
        public const int CFT_ALL_NODES = 5;
    }
}
