/*
 * Three integer security-level codes, 0 to 2, held as constants on a class with no state.
 */
namespace CINEMA
{
    public class ESecurityType
    {
        public const int ST_NOSECURITY = 0;		// None
        public const int ST_AUTHNOPRIV = 1;		// authentication
        public const int ST_AUTHPRIV = 2;		// privacy
    }
}
