/*
 * Six comparison operator codes, equal through greater-or-equal, numbered 1 to 6, so zero matches
 * no operator.
 */
namespace CINEMA
{
    public class _CORR_RULE_OPERATOR
    {
        public const int CR_OP_EQUAL = 1;
        public const int CR_OP_NOTEQUAL = 2;
        public const int CR_OP_LESS = 3;
        public const int CR_OP_LESSEQUAL = 4;
        public const int CR_OP_GREATER = 5;
        public const int CR_OP_GREATEREQUAL = 6;
    }
}
