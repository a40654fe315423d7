/*
 * Best, worst and average operation codes, numbered from one rather than zero.
 */
namespace CINEMA
{
    public class _CORR_FUNCTION_OPERATION
    {
        public const int CF_OP_BEST = 1;
        public const int CF_OP_WORST = 2;
        public const int CF_OP_AVERAGE = 3;
    }
}
