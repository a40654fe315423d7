/*
 * Six evaluation-type codes, 0 to 5, kept as public integer constants with no other members.
 */
namespace CINEMA
{
    public class EVALUATION_TYPE
    {
        public const int EVAL_TYPE_RAW = 0;
        public const int EVAL_TYPE_MIN = 1;
        public const int EVAL_TYPE_MAX = 2;
        public const int EVAL_TYPE_AVG = 3;
        public const int EVAL_TYPE_LAST = 4;
        public const int EVAL_TYPE_SUM = 5;
    }
}
