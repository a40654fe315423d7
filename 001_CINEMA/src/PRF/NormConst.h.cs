/*
 * Declares Int32 codes for profiles: column and filter settings for log and node windows, object
 * types (OT) and property codes (PT) in the 0x50xx range. OT and PT share that range, and several
 * same-named members differ in value, so a code's meaning depends on the class it is read against.
 * These OT and PT have the same class names as those in CINEMA.FLT, so code that imports both
 * namespaces has to qualify them.
 */
using System;

namespace CINEMA.PRF
{
	/// <summary>
	/// Uses the same four values, 1 to 4, as NodeColObjectType, so a number alone does not tell log
	/// columns from node columns.
	/// </summary>
	public class LogColObjectType
	{	
		public const Int32 LCO_WINDOW				= 1;
		public const Int32 LCO_GLOBAL				= 2;
		public const Int32 LCO_PROFILE				= 3;
		public const Int32 LCO_USER					= 4;
	}

	/// <summary>
	/// These are single-bit flags that can be combined, e.g. LFA_CUSTOM | LFA_USER = 5, and tested
	/// one at a time with &amp;.
	/// </summary>
	public class LogFilterActive
	{	
		public const Int32 LFA_CUSTOM				= 1;
		public const Int32 LFA_OBJECT				= 2;
		public const Int32 LFA_USER					= 4;
	}

	/// <summary>
	/// LTP_CURRENT is 0, so an Int32 left at its default value reads as LTP_CURRENT.
	/// </summary>
	public class LogType
	{	
		public const Int32 LTP_CURRENT				= 0;
		public const Int32 LTP_HISTORY				= 1;
	}

	public class NodeColObjectType
	{	
		public const Int32 NCO_WINDOW				= 1;
		public const Int32 NCO_GLOBAL				= 2;
		public const Int32 NCO_PROFILE				= 3;
		public const Int32 NCO_USER					= 4;
	}

	/// <summary>
	/// Object types start at 0x5000, jump to 0x5010 and 0x5020, and from there step by 8 up to
	/// TOPTREEPARENT at 0x5090.
	/// </summary>
	public class OT
	{
		public const Int32 PROFILE					=0x5000;
		public const Int32 PROFILEITEM				=0x5010;
		public const Int32 POLLSETTINGS				=0x5020;
		public const Int32 FORMATTING				=0x5028;
		public const Int32 PREFERENCES				=0x5030;
		public const Int32 MAPWINDOW				=0x5038;
		public const Int32 MAPHIERARCHYSTATE		=0x5040;
		public const Int32 MAINWINDOW				=0x5048;
		public const Int32 NODEWINDOW				=0x5050;
		public const Int32 NODECOLUMNS				=0x5058;
		public const Int32 LOGWINDOW				=0x5060;
		public const Int32 LOGCOLUMNS				=0x5068;
		public const Int32 DISVIEWWINDOW			=0x5070;
		public const Int32 FINDCONNWINDOW			=0x5078;
		public const Int32 DISLOGMANAGERWINDOW		=0x5080;
		public const Int32 DISLOGWINDOW				=0x5088;
		public const Int32 TOPTREEPARENT			=0x5090;
	}

	/// <summary>
	/// Properties step by 1 from 0x5020, but no constant takes 0x502A to 0x502F (INITACT 0x5029 is
	/// followed by SHORTTRAP 0x5030), and none takes 0x5060. The range overlaps OT: MAXPOLLS equals
	/// OT.POLLSETTINGS (0x5020), and WINNETRETRIES equals OT.FORMATTING (0x5028), while
	/// PT.FORMATTING is 0x5074.
	/// </summary>
	public class PT
	{
		public const Int32 MAXPOLLS					=0x5020;
		public const Int32 MAXSEQ					=0x5021;
		public const Int32 MAXPING					=0x5022;
		public const Int32 HTTPTIMEOUT				=0x5023;
		public const Int32 TCPTIMEOUT				=0x5024;
		public const Int32 WINNETTIMEOUT			=0x5025;
		public const Int32 HTTPRETRIES				=0x5026;
		public const Int32 TCPRETRIES				=0x5027;
		public const Int32 WINNETRETRIES			=0x5028;
		public const Int32 INITACT					=0x5029;
		public const Int32 SHORTTRAP				=0x5030;
		public const Int32 NODEHINT					=0x5031;
		public const Int32 NETHINT					=0x5032;
		public const Int32 ATTACHHINT				=0x5033;
		public const Int32 GOTOHINT					=0x5034;
		public const Int32 NETCOLOR					=0x5035;
		public const Int32 NETWIDTH					=0x5036;
		public const Int32 ATTACHWIDTH				=0x5037;
		public const Int32 LEDSET					=0x5038;
		public const Int32 ANIMATEALARM				=0x5039;
		public const Int32 SAVEONCLOSE				=0x503a;
		public const Int32 ARRANGECOLS				=0x503b;
		public const Int32 ARRANGEROWS				=0x503c;
		public const Int32 ARRANGEHSPACE			=0x503d;
		public const Int32 ARRANGEVSPACE			=0x503e;
		public const Int32 ARRANGEUSECOL			=0x503f;
		public const Int32 GRIDX					=0x5040;
		public const Int32 GRIDY					=0x5041;
		public const Int32 GRIDALIGN				=0x5042;
		public const Int32 GRIDSHOW					=0x5043;
		public const Int32 PANELS					=0x5044;
		public const Int32 HIERARCHYWIDTH			=0x5045;
		public const Int32 TOPOLOGYHEIGHT			=0x5046;
		public const Int32 MAPWINDOW				=0x5047;
		public const Int32 COMMONPNLWIDTH			=0x5048;
		public const Int32 ALERTPNLWIDTH			=0x5049;
		public const Int32 DISABLEPOLL				=0x504a;
		public const Int32 ALERTTHRES				=0x504b;
		public const Int32 ICONMATCH				=0x504c;
		public const Int32 CLASSMATCH				=0x504d;
		public const Int32 CLASSMATCHINV			=0x504e;
		public const Int32 TYPEMATCH				=0x504f;
		public const Int32 NODEPOLLTYPE				=0x5050;
		public const Int32 POLLINTOP				=0x5051;
		public const Int32 POLLINT					=0x5052;
		public const Int32 VARMATCH					=0x5053;
		public const Int32 GETCOMMMATCH				=0x5054;
		public const Int32 SETCOMMMATCH				=0x5055;
		public const Int32 TRAPCOMMMATCH			=0x5056;
		public const Int32 NODEADDRMATCH			=0x5057;
		public const Int32 NODEFILTERACTIVE			=0x5058;
		public const Int32 ADDRADDRMATCH			=0x5059;
		public const Int32 ADDRNODEMATCH			=0x505a;
		public const Int32 ADDRTYPE					=0x505b;
		public const Int32 ADDRPOLL					=0x505c;
		public const Int32 ADDRFILTERACTIVE			=0x505d;
		public const Int32 POLLADDRMATCH			=0x505e;
		public const Int32 POLLNODEMATCH			=0x505f;
		public const Int32 POLLPOLLTYPE				=0x5061;
		public const Int32 POLLPOLL					=0x5062;
		public const Int32 POLLFILTERACTIVE			=0x5063;
		public const Int32 NODEWINDOW				=0x5064;
		public const Int32 LOGTYPE					=0x5065;
		public const Int32 PRIORITYOP				=0x5066;
		public const Int32 BEGINTIME				=0x5067;
		public const Int32 ENDTIME					=0x5068;
		public const Int32 FILTERACTIVE				=0x5069;
		public const Int32 LOGWINDOW				=0x506a;
		public const Int32 ACTIVEPAGE				=0x506b;
		public const Int32 VIEWSTYLE				=0x506c;
		public const Int32 STARTNODE				=0x506d;
		public const Int32 ENDNODE					=0x506e;
		public const Int32 SORTCOL					=0x506f;
		public const Int32 SORTASCENDING			=0x5070;
		public const Int32 EXPANDED					=0x5071;
		public const Int32 CUSTOMFILTER				=0x5072;
		public const Int32 OBJECTFILTER				=0x5073;
		public const Int32 FORMATTING				=0x5074;
		public const Int32 ITEM						=0x5075;
		public const Int32 POLLING					=0x5076;
		public const Int32 PREFERENCES				=0x5077;
		/// <summary>
		/// MAINWINDOW here is 0x5078, the same number as OT.FINDCONNWINDOW, while OT.MAINWINDOW is
		/// 0x5048.
		/// </summary>
		public const Int32 MAINWINDOW				=0x5078;
		public const Int32 DISVIEWWINDOW			=0x5079;
		public const Int32 FINDCONNWINDOW			=0x507a;
		public const Int32 DISLOGMANAGERWINDOW		=0x507b;
		public const Int32 DISLOGWINDOW				=0x507c;
		public const Int32 TOPTREEPARENT			=0x507d;
		public const Int32 HIERARCHYSTATE			=0x507e;
		public const Int32 COLUMNS					=0x507f;
	}
}
