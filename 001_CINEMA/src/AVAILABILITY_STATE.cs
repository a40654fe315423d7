/*
 * Integer constants naming four availability states, numbered 0 to 3 with no gaps.
 */
namespace CINEMA
{
    public class AVAILABILITY_STATE
    {
        public const int AVAIL_STATE_DOWN = 0;
        public const int AVAIL_STATE_NOT_M = 1;
        public const int AVAIL_STATE_MAINT = 2;
        public const int AVAIL_STATE_UP = 3;
    }
}
