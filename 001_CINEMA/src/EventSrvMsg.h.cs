using System;

namespace CINEMA
{
    // REGEX-SOURCE
    // EVMSG_TRAPSRV_TRAP -> Received Trap				-> see "DOCS/LogMessages"
    // EVMSG_TRAPSRV_TRAP_COMM -> Received Community	-> see "DOCS/LogMessages"

    // The following file was converted from MsgSrvMessageCatNetman.h

    public class EventMessage
    {
	
		// "MsgSrv_BASE+190"
		public const Int32 EVMSG_TRAPSRV_TRAP					= 1010;	


		// "TrapSrv Invocation"
		public const Int32 EVMSG_TRAPSRV_TRAP_COUNT = 1015;


		// community match
		public const Int32 EVMSG_TRAPSRV_TRAP_COMM				= 1011;


		// "TrapSrv COMMUNITY Invocation"
		public const Int32 EVMSG_TRAPSRV_TRAP_COMM_COUNT = 1016;


		// initialized
		public const Int32 EVMSG_TRAPSRV_TRAP_INIT				= 1012;


		// error on start
		public const Int32 EVMSG_TRAPSRV_TRAP_ERR				= 1013; 


		// stopped
		public const Int32 EVMSG_TRAPSRV_TRAP_DONE				= 1014;	

	
		// "SysLog Invocation"
		public const Int32 EVMSG_TRAPSRV_SYSLOG = 1020;


		/// <summary>
		/// This sits next to EVMSG_TRAPSRV_SYSLOG (1020) at plus one, a different offset from the
		/// trap counters.
		/// </summary>
		public const Int32 EVMSG_TRAPSRV_SYSLOG_COUNT	= 1021;


		// startup confirmation
		public const Int32 EVMSG_TRAPSRV_SYSLOG_INIT			= 1022;


		// could not start
		public const Int32 EVMSG_TRAPSRV_SYSLOG_ERR				= 1023;


		// shut down confirmation
		public const Int32 EVMSG_TRAPSRV_SYSLOG_DONE			= 1024;

		
		//  trap received from agent
		public const Int32 EVMSG_TRAPSRV_AGENT=1030;

	
		// "AgentTrap Invocation"
		public const Int32 EVMSG_TRAPSRV_AGENT_COUNT = 1031;


		// startup confirmation
		public const Int32 EVMSG_TRAPSRV_AGENT_INIT = 1032;


		// shut down confirmation
		public const Int32 EVMSG_TRAPSRV_AGENT_DONE = 1034;


		// could not start
		public const Int32 EVMSG_TRAPSRV_AGENT_ERR = 1033;

		
		// "MsgSrv_BASE+300",
		public const Int32 EVMSG_NETMAN_TESTMESSAGE				= 1050;	


		// "MsgSrv_BASE+301"
		public const Int32 EVMSG_NETMAN_USERLOGON				= 1051;	


		// "MsgSrv_BASE+302"
		public const Int32 EVMSG_NETMAN_USERLOGOFF				= 1052; 


		// "MsgSrv_BASE+303"
		public const Int32 EVMSG_NETMAN_NODEADD					= 1053; 


		// "MsgSrv_BASE+304"
		public const Int32 EVMSG_NETMAN_NODECHANGE				= 1054;


		// "MsgSrv_BASE+305"
		public const Int32 EVMSG_NETMAN_NODEDELETE				= 1055; 


		/// <summary>
		/// The 1100 block matches the dispatcher object types IDMAILDISP to CCRDISP in the filter
		/// OT table, in the same order.
		/// </summary>
		public const Int32 EVMSG_IDMAILDISP_MSG					= 1100;


		//  "MailDisp Invocation"
		public const Int32 EVMSG_NMMAILDISP_MSG					= 1101;


		// pager op
		public const Int32 EVMSG_PAGERDISP_MSG					= 1102; // "PagerDisp Invocation"


		// help desk op
		public const Int32 EVMSG_HDCALLDISP_MSG					= 1103;	


		// call center op
		public const Int32 EVMSG_CCRDISP_MSG					= 1104;	


		// "DatabaseSrv Shut Down is in progress"
		public const Int32 EVMSG_DBSRV_ERROR=1700;


		// "DatabaseSrv Shut Down successful"
		public const Int32 EVMSG_DBSRV_INFO				= 1701;	


		// "PollSrv %1 no response" (R18073)
		public const Int32 EVMSG_POLLSRV_NORESPONSE				= 2210; 


		// "PollSrv %1 no ping response" (R18073)
		public const Int32 EVMSG_POLLSRV_NOPINGRESPONSE			= 2211;	


		// "PollSrv %1 no snmp response" (R18073)
		public const Int32 EVMSG_POLLSRV_NOSNMPRESPONSE			= 2212;	


		// "PollSrv %1 no response (%2:%3)" (R18073)
		public const Int32 EVMSG_POLLSRV_NORESPONSE_EX			= 2220;


		// "PollSrv %1 no ping response (%2)" (R18073)
		public const Int32 EVMSG_POLLSRV_NOPINGRESPONSE_EX		= 2221; 


		// "PollSrv %1 no snmp response (%2:%3)" (R18073)
		public const Int32 EVMSG_POLLSRV_NOSNMPRESPONSE_EX		= 2222;


		// "PingResponse" (R18073)
		public const Int32 EVMSG_POLLSRV_PINGRESPONSE			= 2231;


		// "SnmpResponse" (R18073)
		public const Int32 EVMSG_POLLSRV_SNMPRESPONSE			= 2232;


		// "HttpResponse" (R18073)
		public const Int32 EVMSG_POLLSRV_HTTPRESPONSE			= 2233;


		// "TcpResponse" (R18073)
		public const Int32 EVMSG_POLLSRV_TCPRESPONSE			= 2234;


		// "WinNetResponse" (R18073)
		public const Int32 EVMSG_POLLSRV_WINNETRESPONSE			= 2235;


		// "PingResponse" (R18073)
		public const Int32 EVMSG_POLLSRV_PINGRESPONSE_EX		= 2241;


		// "SnmpResponse" (R18073)
		public const Int32 EVMSG_POLLSRV_SNMPRESPONSE_EX		= 2242;


		// "HttpResponse" (R18073)
		public const Int32 EVMSG_POLLSRV_HTTPRESPONSE_EX		= 2243;


		// "TcpResponse" (R18073)
		public const Int32 EVMSG_POLLSRV_TCPRESPONSE_EX			= 2244;


		// "WinNetResponse" (R18073)
		public const Int32 EVMSG_POLLSRV_WINNETRESPONSE_EX		= 2245;


		// "PingError" (R18073)
		public const Int32 EVMSG_POLLSRV_PINGERROR				= 2251;


		// "SnmpError" (R18073)
		public const Int32 EVMSG_POLLSRV_SNMPERROR				= 2252;


		// "HttpError" (R18073)
		public const Int32 EVMSG_POLLSRV_HTTPERROR				= 2253;


		// "TcpError" (R18073)
		public const Int32 EVMSG_POLLSRV_TCPERROR				= 2254;


		// "WinNetError" (R18073)
		public const Int32 EVMSG_POLLSRV_WINNETERROR			= 2255;


		// "PollError" (R18073)
		public const Int32 EVMSG_POLLSRV_POLLERROR_EX			= 2260;


		// "PingError" (R18073)
		public const Int32 EVMSG_POLLSRV_PINGERROR_EX			= 2261;


		// "SnmpError" (R18073)
		public const Int32 EVMSG_POLLSRV_SNMPERROR_EX			= 2262;


		// "HttpError" (R18073)
		public const Int32 EVMSG_POLLSRV_HTTPERROR_EX			= 2263;


		// "TcpError" (R18073)
		public const Int32 EVMSG_POLLSRV_TCPERROR_EX			= 2264;


		// "WinNetError" (R18073)
		public const Int32 EVMSG_POLLSRV_WINNETERROR_EX			= 2265;


		// "PING_SEND_ERROR" (R18073)
		public const Int32 EVMSG_POLLSRV_PINGSENDERROR			= 2271;


		// "SNMP_SEND_ERROR" (R18073)
		public const Int32 EVMSG_POLLSRV_SNMPSENDERROR			= 2272;


		// "HTTP_SEND_ERROR" (R18073)
		public const Int32 EVMSG_POLLSRV_HTTPSENDERROR			= 2273;


		// "TCP_SEND_ERROR" (R18073)
		public const Int32 EVMSG_POLLSRV_TCPSENDERROR			= 2274;


		// "WINNET_SEND_ERROR" (R18073)
		public const Int32 EVMSG_POLLSRV_WINNETSENDERROR		= 2275;


		// "Community POSIX thread start" (R18073)
		public const Int32 EVMSG_POLLSRV_COMMCLSTART			= 2276;


		// "Community POSIX thread stop" (R18073)
		public const Int32 EVMSG_POLLSRV_COMMCLSTOP				= 2277;


		// "Community POSIX thread problem" (R18073)
		public const Int32 EVMSG_POLLSRV_COMMCLERROR			= 2278;


		// "Threshold with name %1 exceeded"
		public const Int32 EVMSG_THRESHOLD_EXCEEDED				= 2280;


		// "Threshold with name %1 falls back"
		public const Int32 EVMSG_THRESHOLD_RESET				= 2281;


		// "ResponseTime %1 exceeded"
		public const Int32 EVMSG_RESPONSETIME_EXCEEDED			= 2290;


		// "ResponseTime %1 falls back"
		public const Int32 EVMSG_RESPONSETIME_RESET				= 2291;


		// opening availability maintenance
		public const Int32 EVMSG_AVAILMAINTENANCE_BEGIN			= 2310;


		// closing availability maintenance
		public const Int32 EVMSG_AVAILMAINTENANCE_END			= 2320;


		// "MsgSrv_BASE+1000"
		public const Int32 EVMSG_HISTSRV_STARTED				= 2500;	


		// "MsgSrv_BASE+1001"
		public const Int32 EVMSG_HISTSRV_STOPPED				= 2502;	


		// "MsgSrv_BASE+1002"
		public const Int32 EVMSG_HISTSRV_POLL_CREATED			= 2504;	


		// "MsgSrv_BASE+1003"
		public const Int32 EVMSG_HISTSRV_POLL_SCHEDULED			= 2506;


		// "MsgSrv_BASE+1004"
		public const Int32 EVMSG_HISTSRV_POLL_STOPPED			= 2508;


		// "MsgSrv_BASE+1005"
		public const Int32 EVMSG_HISTSRV_POLL_STARTED			= 2510;


		// "MsgSrv_BASE+1006"
		public const Int32 EVMSG_HISTSRV_POLL_DELETED			= 2512;


		// "HistSrv Polling disabled"
		public const Int32 EVMSG_HISTSRV_POLLING_DISABLED		= 2513;


		// "HistSrv Polling enabled"
		public const Int32 EVMSG_HISTSRV_POLLING_ENABLED		= 2514;


		// "MsgSrv_BASE+1020"
		public const Int32 EVMSG_HISTSRV_HIST_STARTED			= 2520;


		// "MsgSrv_BASE+1021"
		public const Int32 EVMSG_HISTSRV_HIST_STOPPPED			= 2522;


		// "MsgSrv_BASE+1022"
		public const Int32 EVMSG_HISTSRV_HIST_SCHEDULED			= 2524;


		// "MsgSrv_BASE+1023"
		public const Int32 EVMSG_HISTSRV_HIST_DATA_DELETED		= 2526;


		// "MsgSrv_BASE+1022"
		public const Int32 EVMSG_HISTSRV_HIST_DATA_COMPRESS		= 2528;


		// "MsgSrv_BASE+1022"
		public const Int32 EVMSG_HISTSRV_HIST_DATA_EXPORT		= 2530;


		// "MsgSrv_BASE+1040"
		public const Int32 EVMSG_HISTSRV_REQUEST_ERROR			= 2540;


		// "Threshold with name %1 exceeded"
		public const Int32 EVMSG_HISTSRV_THRESHOLD_EXCEEDED		= 2550;


		// "Threshold with name %1 hold"
		public const Int32 EVMSG_HISTSRV_THRESHOLD_HOLD			= 2551;


		// "Threshold with name %1 falls back"
		public const Int32 EVMSG_HISTSRV_THRESHOLD_RESET		= 2552;


		// "MsgSrv_BASE+2000"
		public const Int32 EVMSG_EVENTSRV_MSG					= 3000;


		// "MsgSrv_BASE+2100"
		public const Int32 EVMSG_EVENTSRV_ADO_ERROR				= 3100;


		/// <summary>
		/// Authentication results 3101 to 3104 sit between the ADO error (3100) and the forward
		/// error (3105).
		/// </summary>
		public const Int32 EVMSG_EVENTSRV_AUTH_ADDRERR			= 3101;


		public const Int32 EVMSG_EVENTSRV_AUTH_NAMEERR			= 3102;


		public const Int32 EVMSG_EVENTSRV_AUTH_ALIASERR			= 3103;


		public const Int32 EVMSG_EVENTSRV_AUTH_SUCCESS			= 3104;
		
		
		// "MsgSrv_BASE+2105"
		public const Int32 EVMSG_EVENTSRV_FWD_ERROR				= 3105; 

	
		public const Int32 EVMSG_EVENTSRV_EXEC_ERROR			= 3106;


		public const Int32 EVMSG_EVENTSRV_EXEC_INVALID_OBJECT	= 3107;


		/// <summary>
		/// Scheduler messages occupy 5000 and 5001. The multisite messages follow at 5100.
		/// </summary>
		public const Int32 EVMSG_SCHEDULE_ERROR					= 5000;


		public const Int32 EVMSG_SCHEDULE_INFO					= 5001;


		// "MsgSrv_BASE+4000"
		public const Int32 EVMSG_MULTISITE_ERROR				= 5100;	


		// "MsgSrv_BASE+4001"
		public const Int32 EVMSG_MULTISITE_INFO					= 5101;
	};

	/// <summary>
	/// Single-bit event types, so they can be combined into a filter mask. Example: EV_TYPE_ERROR |
	/// EV_TYPE_WARNING = 18.
	/// </summary>
	public class EventType
	{
		public const Int32 EV_TYPE_NONE=0;
		public const Int32 EV_TYPE_INFO=1;
		public const Int32 EV_TYPE_ERROR=2;
		public const Int32 EV_TYPE_TRIGGER=4;
		public const Int32 EV_TYPE_TRAP=8;
		public const Int32 EV_TYPE_WARNING=16;
		public const Int32 EV_TYPE_SYSLOG=32;
	}

	/// <summary>
	/// Plain codes from 0 to 5, not bit flags, so they cannot be combined.
	/// </summary>
	public class EventObjectType
	{
		public const Int32 EV_OT_NONE=0;
		public const Int32 EV_OT_SYSTEM=1;
		public const Int32 EV_OT_EXTENTITY=2;
		public const Int32 EV_OT_NODE=3;
		public const Int32 EV_OT_POLL= 4;
		public const Int32 EV_OT_MO=5;
	}
}
