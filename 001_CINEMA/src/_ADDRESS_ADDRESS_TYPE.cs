/*
 * Integer codes for network, broadcast and device addresses, numbered from zero.
 */
namespace CINEMA 
{
    public class _ADDRESS_ADDRESS_TYPE
    {
        public const int ADDRTYPE_NETWORK = 0;
        public const int ADDRTYPE_BROADCAST = 1;
        public const int ADDRTYPE_DEVICE = 2;
    }

}
