/*
 * Groups integer codes into static classes of Int32 constants, so callers store and compare plain
 * numbers under readable names; nothing here holds state or runs code. Most classes are plain
 * enumerations in which each value stands alone. MultisiteModule, MultisiteActiveImport and the
 * high AGGR values are single bits that can be combined with OR and tested with AND. Being const,
 * the values are copied into callers when they compile, so callers in other assemblies keep an old
 * number until they are rebuilt.
 */
using System;

namespace CINEMA
{

	/// <summary>
	/// NONE is zero, so an Int32 left at its default value reads as NONE.
	/// </summary>
	public class SORT
	{
		public const Int32 NONE							= 0;
		public const Int32 ASC							= 1;
		public const Int32 DESC							= 2;
	}

	/// <summary>
	/// These are consecutive codes, not flags: SCM_IGNORE | SCM_CAPITAL_FIRST gives 3, which is
	/// SCM_CAPITAL_LAST, so compare modes with == and do not combine them.
	/// </summary>
	public class  STRING_CASE_MODE
	{
		public const Int32 SCM_NONE						= 0x0000;
		public const Int32 SCM_IGNORE					= 0x0001;
		public const Int32 SCM_CAPITAL_FIRST			= 0x0002;
		public const Int32 SCM_CAPITAL_LAST				= 0x0003;
	}

	/// <summary>
	/// NONE and ATTRIBUTE share the value 0, so a zero type code matches both names.
	/// </summary>
	public class AT
	{
	
		// --- value names
		public const Int32 NONE							= 0;
    
		// --- attribute types [internal]
		public const Int32 ATTRIBUTE					= 0;
		public const Int32 INT							= 1;
		public const Int32 INT64						= 2;
		public const Int32 DOUBLE						= 4;
		public const Int32 BOOL							= 5;
		public const Int32 STRING						= 6;
		public const Int32 DATE							= 7;
		public const Int32 BIN							= 8;
		public const Int32 UUID							= 9;
		public const Int32 NULL							= 10;
		public const Int32 WSTRING						= 11;
	
		// --- extended attribute types
		public const Int32 EXTENDET_TYPES				= 40;
		/// <summary>
		/// VECTOR shares 40 with EXTENDET_TYPES, so the boundary constant also names the first
		/// extended type. All extended values (40, 50, 54, 55) lie above the internal ones, which
		/// end at WSTRING = 11.
		/// </summary>
		public const Int32 VECTOR						= 40;
		public const Int32 OBJECT						= 50;
		public const Int32 GETFILTER					= 54;
		public const Int32 CNDFILTER					= 55;

		// for C#
		public const Int32 FORCE_INT					= -1;
	};
	
	public class CND_TYPE
	{
		public const Int32 CND_NONE			= 0;
        public const Int32 CND_EQ			= 1;
        public const Int32 CND_NEQ			= 2;
        public const Int32 CND_LS			= 3;
        public const Int32 CND_LE			= 4;
        public const Int32 CND_GT			= 5;
        public const Int32 CND_GE			= 6;
        public const Int32 CND_RG			= 7;
        public const Int32 CND_LK			= 8;
        public const Int32 CND_MCS			= 9;
        public const Int32 CND_MTCH			= 10;
        public const Int32 CND_RMTCH		= 11;
        public const Int32 CND_CONT			= 12;
        // for C# !!!
        public const Int32 FORCE_INT		= -1;
    }

	/// <summary>
	/// Modes and query-information codes stay at or below 20, while DISTINCT (128) and OVERFLOWTYPE
	/// (256) are single bits above them. For example COUNT | DISTINCT = 129, and 129 &amp; 127
	/// gives back 1, which is COUNT.
	/// </summary>
	public class AGGR
	{
		// aggregation mode
		public const Int32 NONE						= 0;
		public const Int32 COUNT					= 1;
		public const Int32 SUM						= 2;
		public const Int32 AVG						= 3;
		public const Int32 MAX						= 4;
		public const Int32 MIN						= 5;
		public const Int32 GROUP					= 10;
		
		// additional informations for query
		public const Int32 INFO						= 16;
		public const Int32 TYPE						= 17;
		public const Int32 NAME						= 18;
		public const Int32 SIZE						= 19;
		public const Int32 DEFAULT					= 20;
		
		// additionalch's
		public const Int32 DISTINCT					= 128;
		public const Int32 OVERFLOWTYPE				= 256;
	}

	public class _MULTISITE_ACTIVE_SYSTEM
	{
		public const Int32 ACTIVE_SYSTEM_ID			=-1;
	}

	/// <summary>
	/// These are plain codes, not in ascending order: RSS_WANTMONITOR (19), RSS_WANTBACKUP (7) and
	/// RSS_WANTRESTORE (8) come last but fall between earlier values, so check a new state against
	/// the whole list for duplicates.
	/// </summary>
	public class RemoteServerState
	{
		// Server Status
		public const Int32 RSS_NONE					=	0;
		
		public const Int32 RSS_WAITUPDATE			=	5;
		
		public const Int32 RSS_RESTORE				=	9;
		public const Int32 RSS_NM_POLLING			=  10;
		
		public const Int32 RSS_WAITRESTORE			=  13;
		
		public const Int32 RSS_IM_RUNNING			=  14;
		public const Int32 RSS_NM_RUNNING			=  15;
		public const Int32 RSS_BACKUP				=  16;
		public const Int32 RSS_MONITOR				=  18;

		public const Int32 RSS_MSS_CONNECT			=  25;
		public const Int32 RSS_MSS_ERROR			=  26;
		public const Int32 RSS_MSS_WRONGVER			=  27;
		public const Int32 RSS_NO_MSS				=  28;
		public const Int32 RSS_NO_MSBS				=  29;
		public const Int32 RSS_RUNNING				=  30;
		public const Int32 RSS_UNREACHABLE			=  31;
		public const Int32 RSS_ERROR				=  32;
		public const Int32 RSS_WRONGDBID			=  33;
		public const Int32 RSS_WRONGVERSION			=  34;
		public const Int32 RSS_NOLICENCE			=  35;
		public const Int32 RSS_BACKUPCONFLICT		=  36;
		public const Int32 RSS_WANTMONITOR			=  19;
		public const Int32 RSS_WANTBACKUP			=   7;
		public const Int32 RSS_WANTRESTORE			=   8;
		public const Int32 RSS_CANCELCONFLICT		=  37;
	}

	/// <summary>
	/// Numerically MOT_RIMPORT (5) equals MOT_REMOTE_MASTER | MOT_IMPORT and MOT_REXPORT (6) equals
	/// MOT_REMOTE_MASTER | MOT_EXPORT, so a bit test for MOT_IMPORT also matches MOT_RIMPORT.
	/// </summary>
	public class MultisiteObjectType
	{
		public const Int32 MOT_NONE					= 0;
		public const Int32 MOT_IMPORT				= 1;
		public const Int32 MOT_EXPORT				= 2;
		public const Int32 MOT_REMOTE_MASTER		= 4;
		public const Int32 MOT_RIMPORT				= 5;
		public const Int32 MOT_REXPORT				= 6;
	}

	public class MultisiteTaskType
	{
	
		public const Int32 MTT_NONE					= 0;
		public const Int32 MTT_UPDATESYSTEM			= 1;
		public const Int32 MTT_IMPORTDATA			= 100;
		public const Int32 MTT_REMOVEDATA			= 101;
		public const Int32 MTT_RESTOREDATA			= 102;
	}

	/// <summary>
	/// Each module apart from OIM_NONE and OIM_ALL is one bit, so a set of modules is their OR,
	/// e.g. OIM_NODE | OIM_MAP = 0x0101. OIM_ALL is -1, which sets all 32 bits, so ANDing it with
	/// any module flag returns that flag.
	/// </summary>
	public class MultisiteModule
	{
		public const Int32 OIM_NONE					= 0;
		public const Int32 OIM_NODE					= 0x0001;
		public const Int32 OIM_NODE_HIST			= 0x0002;
		public const Int32 OIM_TOPTREE				= 0x0010;
		public const Int32 OIM_TOPTREE_NODE			= 0x0020;
		public const Int32 OIM_MAP					= 0x0100;
		public const Int32 OIM_MAP_NODE				= 0x0200;
	
		public const Int32 OIM_HISTORY_DATA			= 0x2000; // special handling on export/import
		public const Int32 OIM_AVAILABILITY			= 0x4000;
	
		public const Int32 OIM_INVENTORY			= 0x10000; // for future use only
		public const Int32 OIM_INVENTORY_DATA		= 0x20000;
		public const Int32 OIM_INVAGENTSTATUS		= 0x40000;

		public const Int32 OIM_HIST_ARCHIVE			= 0x80000;
		public const Int32 OIM_RESPONSETIME			=0x100000; // for future use only
		public const Int32 OIM_NETFLOW				=0x200000; // Netflow server
		public const Int32 OIM_RMON					=0x400000; // RMON Server

		// special handling for certain function (must be last !!!!)
		public const Int32 OIM_ALL					= -1;
	}

	/// <summary>
	/// Each plain flag is followed by its E-prefixed flag at twice its value. All eight fit in the
	/// low byte, so the full set is 255.
	/// </summary>
	public class MultisiteActiveImport
	{
		public const Int32 MAI_NONE					= 0;
		public const Int32 MAI_NODE					= 1;
		public const Int32 MAI_ENODE				= 2;
		public const Int32 MAI_MAP					= 4;
		public const Int32 MAI_EMAP					= 8;
		public const Int32 MAI_TOPTREE				= 16;
		public const Int32 MAI_ETOPTREE				= 32;
		public const Int32 MAI_PERFCONF				= 64;
		public const Int32 MAI_EPERFCONF			= 128;
	}

	public class MultisiteMonitorSetting
	{
		public const Int32 MMS_NONE					= 0;
		public const Int32 MMS_IGNORENOPOLL			= 1;
	}

	public class MultisiteTimeAdaption
	{
		public const Int32 MTA_NONE					= 0;
		public const Int32 MTA_AUTO					= 1;
		public const Int32 MTA_MANUAL				= 2;
	}

}
