/*
 * Each code is a separate bit, so combined codes OR together without clashing; for example, 1|2
 * gives 3.
 */
namespace CINEMA
{
    public class EMibAccessType
    {	
	    public const  int MAT_GET = 1;
	    public const  int MAT_SET = 2;
	    public const  int MAT_TRAP = 4;
    }
}
