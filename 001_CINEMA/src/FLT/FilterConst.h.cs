/*
 * Declares object-type (OT) and property (PT) codes for filters and their actions, all in the
 * 0x65xx range. The two classes share that range, so one number can be both an object type and a
 * property. Only the class a code is read against tells the two apart.
 */
using System;

namespace CINEMA.FLT
{
	/// <summary>
	/// Object types from FILTER to TEMPLATEACTION step by 8 (0x6500, 0x6508, ... up to 0x6590), 19
	/// values in all. From AUTHENTICATEACTION on they step by 1, from 0x6591 to 0x6596.
	/// </summary>
	public class OT
	{
		public const Int32 FILTER					=0x6500;
		public const Int32 EVENTFILTER				=0x6508;
		public const Int32 EVENTACTION				=0x6510;
		public const Int32 EXECUTEACTION			=0x6518;
		public const Int32 HELPDESKACTION			=0x6520;
		public const Int32 LOGACTION				=0x6528;
		public const Int32 FORWARDACTION			=0x6530;
		public const Int32 ADOACTION				=0x6538;
		public const Int32 ADOFIELD					=0x6540;
		public const Int32 ALARMACTION				=0x6548;
		public const Int32 PAGERACTION				=0x6550;
		public const Int32 MAILACTION				=0x6558;
		public const Int32 REMEDYACTION				=0x6560;
		public const Int32 COMMCENTERACTION			=0x6568;
		public const Int32 FILTERCONTROLACTION		=0x6570;
		public const Int32 FILTERGOTOACTION			=0x6578;
		public const Int32 EVENTFORWARDACTION		=0x6580;
		public const Int32 POLLCONTROLACTION		=0x6588;
		public const Int32 TEMPLATEACTION			=0x6590;
		public const Int32 AUTHENTICATEACTION		=0x6591;
		public const Int32 IDMAILDISP				=0x6592;
		public const Int32 NMMAILDISP				=0x6593;
		public const Int32 MMPAGERDISP				=0x6594;
		public const Int32 HDCALLDISP				=0x6595;
		public const Int32 CCRDISP					=0x6596;
	}

	/// <summary>
	/// Property codes run without gaps from 0x6500 to 0x652b. Several equal object codes in OT:
	/// FILTERID equals OT.FILTER (0x6500) and CLEARFILTER equals OT.EVENTFILTER (0x6508).
	/// PT.EVENTFILTER itself is 0x6503, so same-named members of the two classes do not share
	/// values.
	/// </summary>
	public class PT
	{

		public const Int32 FILTERID					=0x6500;
		public const Int32 MESSAGEMATCH				=0x6501;
		public const Int32 GROUPMATCH				=0x6502;
		public const Int32 EVENTFILTER				=0x6503;
		public const Int32 ACTIONID					=0x6504;
		public const Int32 BLOCKTIME				=0x6505;
		public const Int32 BLOCKMASK				=0x6506;
		public const Int32 USENAME					=0x6507;
		public const Int32 CLEARFILTER				=0x6508;
		public const Int32 CLEARDUPS				=0x6509;
		public const Int32 CONNECTSTRING			=0x650a;
		public const Int32 ADOACTION				=0x650b;
		public const Int32 ISINDEX					=0x650c;
		public const Int32 EXTPROCESS				=0x650d;
		public const Int32 MAILHOST					=0x650e;
		public const Int32 USERID					=0x650f;
		public const Int32 USERNAME					=0x6510;
		public const Int32 FROMADDR					=0x6511;
		public const Int32 TOADDR					=0x6512;
		public const Int32 EXPANDED					=0x6513;
		public const Int32 NAMEMATCH				=0x6514;
		public const Int32 FILTERTARGET				=0x6515;
		public const Int32 ACTIONTARGET				=0x6516;
		public const Int32 ACTIONDETAILS			=0x6517;
		public const Int32 FIELDS					=0x6518;
		public const Int32 DATA						=0x6519;
		public const Int32 NOTIFY					=0x651a;
		public const Int32 EXECUTEDETAILS			=0x651b;
		public const Int32 LOGDETAILS				=0x651c;
		public const Int32 FORWARDDETAILS			=0x651d;
		public const Int32 ADODETAILS				=0x651e;
		public const Int32 ALARMDETAILS				=0x651f;
		public const Int32 PAGERDETAILS				=0x6520;
		public const Int32 MAILDETAILS				=0x6521;
		public const Int32 REMEDYDETAILS			=0x6522;
		public const Int32 COMMCENTERDETAILS		=0x6523;
		public const Int32 FILTERCONTROLDETAILS		=0x6524;
		public const Int32 HELPDESKDETAILS			=0x6525;
		public const Int32 FILTERGOTODETAILS		=0x6526;
		public const Int32 EVENTFORWARDDETAILS		=0x6527;
		public const Int32 POLLCONTROLDETAILS		=0x6528;
		public const Int32 TEMPLATEDETAILS			=0x6529;
		public const Int32 AUTHENTICATEDETAILS		=0x652a;
		public const Int32 CASESENSITIVE			=0x652b;
	}
}
