/*
 * Seven integer status codes, 0 to 6, held as public constants, where 0 is the unknown value.
 */
namespace CINEMA
{
    public class POLLING_STATUS
    {	
            // status definitions of polling manager
        public const int PS_UNKNOWN = 0;
        public const int PS_ACTIVE = 1;
        public const int PS_STOPPED = 2;
        public const int PS_SCHEDULED = 3;
        public const int PS_DELETED = 4;
        public const int PS_SUSPENDED = 5;
        public const int PS_WAITING = 6;
    }
}
