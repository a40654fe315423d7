/*
 * Two integer codes telling a single-address reservation from a subnet reservation.
 */
namespace CINEMA 
{
    public class _ADDRESS_RESERVATION_TYPE
    {
        public const int RESERV_SINGLE_ADDRESS = 0;
        public const int RESERV_SUBNET = 1;
    }
}
