/*
 * Two polling-type codes, 1 and 2; no constant uses 0.
 */
namespace CINEMA
{
    public class POLLING_TYPE
    {	
	    public const int PT_STATUS_POLLING = 1;
	    public const int PT_HISTORY_POLLING = 2;
    }
}
