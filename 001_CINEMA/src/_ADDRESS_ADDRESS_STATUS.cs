/*
 * Integer constants naming three address states: free, occupied and reserved.
 */
namespace CINEMA {
    public class _ADDRESS_ADDRESS_STATUS {
        public const int ADDRSTAT_FREE = 0;
        public const int ADDRSTAT_OCCUPIED = 1;
        public const int ADDRSTAT_RESERVED = 2;
    }
}
