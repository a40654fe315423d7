/*
 * Two integer constants, 0 and 1, that tell the two object kinds apart.
 */
namespace CINEMA
{
    public class EMibAccessObjectType
    {	
	    public const int MA_OT_NODE = 0;
	    public const int MA_OT_GROUP = 1;
    }
}
