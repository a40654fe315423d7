namespace CINEMA
{
    /// <summary>
    /// Stored SNMP security model codes; zero means none is used.
    /// </summary>
    public class ESecurityModel
    {
        public const int SM_NO = 0;		// None
        public const int SM_USM = 1;		// User Based Security Model
    }
}
