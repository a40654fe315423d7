/*
 * Defines named Int32 type codes as public constants of one class, with no methods, fields or
 * state. The names are grouped by prefix into numeric blocks, and each block sits in its own
 * range. Callers compare or switch on these numbers, so every value works as a shared contract. C#
 * copies a const value into each assembly that uses it at compile time, so a changed number only
 * reaches other assemblies once they are rebuilt. Some names share a value, and declaration order
 * does not follow numeric order, so any new code must be checked against the whole class for
 * collisions.
 */
using System;
namespace CINEMA
{
	/// <summary>
	/// Only constants live here, so no instance is ever needed. The small codes (COT_, GE_OT_, NONE
	/// and the DYNAMIC family) all lie below 16. The other blocks start at 4096 or higher, except
	/// OBJECT_INFO through ERROR, which span 16 to 80. DYNAMIC_ID is larger than every other value
	/// in the class.
	/// </summary>
	public class OT
	{
		/// <summary>
		/// The COT_ codes run 1 to 5 and then 10 to 12, leaving 6 to 9 without a name here. COT_A
		/// is also numerically equal to GE_OT_SUBTYPE, so a bare 1 does not tell which family it
		/// came from. The family has to be known from context.
		/// </summary>
		public const Int32 COT_A = 1;
		public const Int32 COT_B = 2;
		public const Int32 COT_TRUE = 3;
		public const Int32 COT_FALSE = 4;
		public const Int32 COT_ELEMENT = 5;
		/// <summary>
		/// COT_POLL (10), COT_MO (11) and COT_NODE (12) are a separate numbering from POLL (8320),
		/// STATUS_POLL (8565), STATUS_MO (8566) and NODE (8192). A COT_ value compared against one
		/// of the large codes never matches, even where the names look related.
		/// </summary>
		public const Int32 COT_POLL = 10;
		public const Int32 COT_MO = 11;
		public const Int32 COT_NODE = 12;
		/// <summary>
		/// GE_OT_NODE has the same value as NONE (0), and GE_OT_SUBTYPE has the same value as COT_A
		/// (1). Because of this, a switch cannot list both names of such a pair as case labels; the
		/// compiler reports a duplicate case.
		/// </summary>
		public const Int32 GE_OT_NODE = 0;
		public const Int32 GE_OT_SUBTYPE = 1;
		/// <summary>
		/// The node block runs from 8192 to 8574. Its first entries step by 32: NODE 8192,
		/// NODEGROUP 8224, NODEGROUPNODE 8256, ADDRESS 8288 and POLL 8320, on through WINNETPOLL
		/// 8448 and SUBTYPE 8480. After that the step shrinks to 16 for SUBTYPEPARAM, MAINTENANCE
		/// and THRESHOLD.
		/// </summary>
		public const Int32 NODE = 8192;
		public const Int32 NODEGROUP = 8224;
		/// <summary>
		/// GROUP is another name for NODEGROUP, not a new code. GROUP == NODEGROUP is true, and
		/// changing NODEGROUP moves GROUP with it. The two cannot both appear as case labels in one
		/// switch.
		/// </summary>
		public const Int32 GROUP = NODEGROUP;
		public const Int32 NODEGROUPNODE = 8256;
		/// <summary>
		/// GROUP_ASSIGNMENT is another name for NODEGROUPNODE (8256). It follows the same rules as
		/// GROUP: it compares equal to NODEGROUPNODE, it moves with it, and it cannot share a
		/// switch with it.
		/// </summary>
		public const Int32 GROUP_ASSIGNMENT = NODEGROUPNODE;
		public const Int32 ADDRESS = 8288;
		public const Int32 POLL = 8320;
		/// <summary>
		/// HISTORYPOLL sits at POLL + 2 (8322). This places it inside the 32-wide gap before
		/// SNMPPOLL (8352), not on the step-of-32 grid the other poll codes follow.
		/// </summary>
		public const Int32 HISTORYPOLL = 8322;
		public const Int32 SNMPPOLL = 8352;
		public const Int32 HTTPPOLL = 8384;
		public const Int32 TCPPOLL = 8416;
		public const Int32 WINNETPOLL = 8448;
		public const Int32 SUBTYPE = 8480;
		public const Int32 SUBTYPEPARAM = 8496;
		public const Int32 MAINTENANCE = 8512;
		public const Int32 THRESHOLD = 8528;
		/// <summary>
		/// THRESHOLDITEM and THRESHOLDREF follow THRESHOLD at +1 and +2 (8529 and 8530). 8531 to
		/// 8542 have no name here, so HISTORY at 8543 is the next used value.
		/// </summary>
		public const Int32 THRESHOLDITEM = 8529;
		public const Int32 THRESHOLDREF = 8530;
		/// <summary>
		/// HISTORY starts a run numbered by one that ends at PROVISIONING_CONFIG (8574). The only
		/// value in that run without a name is 8568, between STATUS_NODE (8567) and STATUS_LINE
		/// (8569). A code added at the end of this block would be 8575.
		/// </summary>
		public const Int32 HISTORY = 8543;
		public const Int32 SNMP = 8544;
		public const Int32 BROWSE = 8545;
		public const Int32 SNMPOVERHTTP = 8546;
		public const Int32 ADDRESSSUBTYPE = 8547;
		public const Int32 HTTP = 8548;
		public const Int32 TCP = 8549;
		public const Int32 WINNET = 8550;
		public const Int32 PING = 8551;
		public const Int32 SYSINFO = 8552;
		public const Int32 CUSTOMINFO = 8553;
		public const Int32 SUBTYPERELATION = 8554;
		public const Int32 DEVICEMANAGER = 8555;
		public const Int32 ERMGROUPNODE = 8556;
		public const Int32 AUTHENTICATION = 8557;
		public const Int32 SNMPENGINEID = 8558;
		public const Int32 MIBACCESS = 8559;
		public const Int32 CORRELATION = 8560;
		public const Int32 CORR_RULE = 8561;
		public const Int32 CORR_FUNCTION = 8562;
		public const Int32 CORR_VALUE = 8563;
		public const Int32 CORR_OBJECT = 8564;
		public const Int32 STATUS_POLL = 8565;
		public const Int32 STATUS_MO = 8566;
		public const Int32 STATUS_NODE = 8567;
		public const Int32 STATUS_LINE = 8569;
		public const Int32 ADDRESS_NET = 8570;
		public const Int32 ADDRESS_ADDRESS = 8571;
		public const Int32 ADDRESS_RESERVATION = 8572;
		public const Int32 GE_ELEMENTS = 8573;
		public const Int32 PROVISIONING_CONFIG = 8574;
		/// <summary>
		/// The H block starts at 12288. Its first seven entries, HCONFIG through HTHRESHOLDS
		/// (12480), are 32 apart. From 12480 onward the numbering becomes dense, and the entries
		/// are declared in a different order from their values.
		/// </summary>
		public const Int32 HCONFIG = 12288;
		public const Int32 HMIBVAR = 12320;
		public const Int32 HMIBVARCONTAINER = 12352;
		public const Int32 HNAME = 12384;
		public const Int32 HSPEED = 12416;
		public const Int32 HSPEEDITEM = 12448;
		public const Int32 HTHRESHOLDS = 12480;
		/// <summary>
		/// HHISTORY (12483) fills a slot between codes that are declared further down. HPROFILE
		/// (12481), HPROFILEWND (12482), HPROTOCOL (12484) and HPROPMAN (12487) appear after
		/// ARCVALUEMAP. Together with the lines here they use every value from 12480 to 12492.
		/// </summary>
		public const Int32 HHISTORY = 12483;
		public const Int32 HTASK = 12485;
		public const Int32 HHISTDATA = 12486;
		public const Int32 HTASKTEMPLATE = 12488;
		public const Int32 HSPEEDVALUE = 12489;
		public const Int32 HPEAKVALUE = 12490;
		public const Int32 HTASKSET = 12491;
		public const Int32 HTASKSETREF = 12492;
		/// <summary>
		/// AVAILABILITY_ALL to AVAILABILITY_CONFIG take 12496 to 12499, and AVAILABILITY_50 and
		/// AVAILABILITY take 12511 and 12512. All of these are separate from the
		/// AVAILABILITY_ARCHIVE family starting at 12816. An AVAILABILITY code from one group never
		/// equals one from the other.
		/// </summary>
		public const Int32 AVAILABILITY_ALL = 12496;
		public const Int32 AVAILABILITY_GROUP = 12497;
		public const Int32 AVAILABILITY_NODE = 12498;
		public const Int32 AVAILABILITY_CONFIG = 12499;
		public const Int32 AVAILABILITY_50 = 12511;
		public const Int32 AVAILABILITY = 12512;
		public const Int32 HIDGROUPS = 12513;
		public const Int32 HGROUPNAMES = 12514;
		public const Int32 ARCCONFIG = 12519;
		public const Int32 ARCHISTORY = 12520;
		public const Int32 ARCVALUEMAP = 12521;
		/// <summary>
		/// These H codes are declared here but belong numerically inside the 12481 to 12518 span
		/// declared above. Reading the file top to bottom does not show the free values. Search the
		/// whole class for a number before assigning it.
		/// </summary>
		public const Int32 HPROFILE = 12481;
		public const Int32 HPROFILEWND = 12482;
		public const Int32 HPROTOCOL = 12484;
		public const Int32 HPROPMAN = 12487;
		public const Int32 HGRAPHITEM = 12515;
		public const Int32 HTABLEITEM = 12518;
		public const Int32 HREPORTS = 12516;
		public const Int32 HREPORT_LOCATION = 12517;
		/// <summary>
		/// The window and chart codes take 12528 to 12534. PATTERN (12534) is followed by HVALUES
		/// at 12536, so 12535 is not named here, and neither are 12538 or 12539, which sit before
		/// HPROPERTIES (12540).
		/// </summary>
		public const Int32 PERSISTENT_WINDOW = 12528;
		public const Int32 TABLE_WINDOW = 12529;
		public const Int32 CHART_WINDOW = 12530;
		public const Int32 CHART = 12531;
		public const Int32 CHART_ITEMS = 12532;
		public const Int32 PATTERNMAPPER = 12533;
		public const Int32 PATTERN = 12534;
		public const Int32 HVALUES = 12536;
		public const Int32 HRELATIONS = 12537;
		public const Int32 HPROPERTIES = 12540;
		public const Int32 TASKREF = 12541;
		public const Int32 HMIBVARS = 12542;
		public const Int32 HMIBVARARRAY = 12543;
		/// <summary>
		/// RESPONSE_TIME is 12800 and has no name at 12801. The archive code is 12802, and the
		/// daily to yearly codes follow it at 12803 to 12806, one apart.
		/// </summary>
		public const Int32 RESPONSE_TIME = 12800;
		public const Int32 RESPONSE_TIME_ARCHIVE = 12802;
		public const Int32 RESPONSE_TIME_DAILY = 12803;
		public const Int32 RESPONSE_TIME_WEEKLY = 12804;
		public const Int32 RESPONSE_TIME_MONTHLY = 12805;
		public const Int32 RESPONSE_TIME_YEARLY = 12806;
		/// <summary>
		/// Each availability code equals its response-time counterpart plus 14. For example,
		/// RESPONSE_TIME_ARCHIVE 12802 + 14 = 12816, RESPONSE_TIME_DAILY 12803 + 14 = 12817, and
		/// RESPONSE_TIME_YEARLY 12806 + 14 = 12820. RESPONSE_TIME itself (12800) plus 14 gives
		/// 12814, which has no name, so the offset holds only for the archive and period codes.
		/// </summary>
		public const Int32 AVAILABILITY_ARCHIVE = 12816;
		public const Int32 AVAILABILITY_DAILY = 12817;
		public const Int32 AVAILABILITY_WEEKLY = 12818;
		public const Int32 AVAILABILITY_MONTHLY = 12819;
		public const Int32 AVAILABILITY_YEARLY = 12820;
		/// <summary>
		/// The MAP block runs from 13568 to 13792, mostly in steps of 16. MAPHIERARCHYLINK (13585),
		/// MAPATTACHPOINTS (13713) and MAPRECTIMAGE (13781) sit off that grid, just above
		/// MAPHIERARCHY, MAPNETATTACHIMAGE and MAPTEXTLINES.
		/// </summary>
		public const Int32 MAP = 13568;
		public const Int32 MAPHIERARCHY = 13584;
		public const Int32 MAPHIERARCHYLINK = 13585;
		public const Int32 MAPMAPIMAGE = 13600;
		public const Int32 MAPNODEIMAGE = 13616;
		public const Int32 MAPBITMAPIMAGE = 13632;
		public const Int32 MAPNETIMAGE = 13648;
		public const Int32 MAPLINEIMAGE = 13664;
		public const Int32 MAPNETPOINTS = 13680;
		public const Int32 MAPLINEPOINTS = 13696;
		public const Int32 MAPNETATTACHIMAGE = 13712;
		public const Int32 MAPATTACHPOINTS = 13713;
		public const Int32 MAPHIERARCHYIMAGE = 13728;
		public const Int32 MAPGOTOIMAGE = 13744;
		public const Int32 MAPTEXTIMAGE = 13760;
		public const Int32 MAPTEXTLINES = 13776;
		public const Int32 MAPRECTIMAGE = 13781;
		public const Int32 MAPMAPATTR = 13792;
		/// <summary>
		/// CLASS is 24576, and CLASS_MENU, CLASS_TCP and CLASS_VARIABLES follow at +1 to +3.
		/// CLASS_CUSTOM is CLASS + 32, but its variants are not simply base + 32. CLASS_MENU + 32
		/// is 24609, which is CLASS_CUSTOM_HTTP, while CLASS_CUSTOM_MENU is 24610. Match custom and
		/// plain codes by name, not by arithmetic.
		/// </summary>
		public const Int32 CLASS = 24576;
		public const Int32 CLASS_MENU = 24577;
		public const Int32 CLASS_TCP = 24578;
		public const Int32 CLASS_VARIABLES = 24579;
		public const Int32 CLASS_CUSTOM = 24608;
		public const Int32 CLASS_CUSTOM_HTTP = 24609;
		public const Int32 CLASS_CUSTOM_MENU = 24610;
		public const Int32 CLASS_CUSTOM_TCP = 24611;
		public const Int32 CLASS_CUSTOM_VARIABLES = 24612;
		public const Int32 CLASS_CUSTOM_POLL = 24613;
		public const Int32 CLASSVAR = 24640;
		public const Int32 CLASSVALUE = 24672;
		public const Int32 CLASS_PARAMNAME = 24688;
		/// <summary>
		/// CLASS_SUBTYPE, CLASS_SUBTYPE_CONFIG and CLASS_SUBTYPE_CONFIG_PARAM step by 32 (24704,
		/// 24736, 24768). CLASS_DETECT_SUBTYPE then follows at 24800.
		/// </summary>
		public const Int32 CLASS_SUBTYPE = 24704;
		public const Int32 CLASS_SUBTYPE_CONFIG = 24736;
		public const Int32 CLASS_SUBTYPE_CONFIG_PARAM = 24768;
		public const Int32 CLASS_DETECT_SUBTYPE = 24800;
		public const Int32 CLASS_RELATION = 24816;
		public const Int32 CLASS_RELATION_CONFIG = 24818;
		public const Int32 CLASS_RELATION_CONFIG_PARAM = 24820;
		public const Int32 CLASS_PROPERTY = 24832;
		public const Int32 CLASS_PROPERTY_VALUE = 24864;
		public const Int32 CLASS_PROPERTY_SUBTYPE_CONFIG = 24928;
		public const Int32 CLASS_SEQUENCE_SUBTYPE_CONFIG = 24944;
		public const Int32 CLASS_FUNCTION_GROUP_CONFIG = 24992;
		public const Int32 CLASS_VERSION = 25008;
		public const Int32 CLASS_MAPPING_VALUE = 25040;
		public const Int32 CLASS_SEQUENCE = 25056;
		public const Int32 CLASS_SEQUENCE_PROPERTY = 25072;
		public const Int32 CLASS_SEQUENCE_PROPERTY_SUB = 25074;
		public const Int32 CLASS_VARIABLE_DEFINITION = 25088;
		public const Int32 CLASS_VARIABLE_VARIABLE = 25104;
		public const Int32 CLASS_VARIABLE_INDEX = 25152;
		public const Int32 CLASS_VARIABLE_INDEX_VALUE = 25168;
		public const Int32 CLASS_CASE = 25200;
		public const Int32 CLASS_SWITCH_VAR = 25216;
		public const Int32 CLASS_CASE_VALUE = 25248;
		public const Int32 CLASS_PROPERTY_SETVAR = 25280;
		public const Int32 CLASS_CASE_OPERATION = 25296;
		public const Int32 CLASS_CASE_RANGE = 25312;
		public const Int32 CLASS_CASE_CONST = 25328;
		public const Int32 CLASS_PROPERTY_SUBTYPE_GETMAPPPING = 25344;
		public const Int32 CLASS_PROPERTY_SUBTYPE_SETMAPPPING = 25360;
		public const Int32 CLASS_SUBTYPE_SUBTYPE = 25376;
		/// <summary>
		/// In the three rating and menu-hide pairs, each custom code is 16 above its plain one. For
		/// example, CLASS_RATING 25424 + 16 = 25440 (CLASS_CUSTOM_RATING), and CLASS_MENU_HIDE
		/// 25456 + 16 = 25472 (CLASS_CUSTOM_MENU_HIDE).
		/// </summary>
		public const Int32 CLASS_PROPERTY_RATING = 25392;
		public const Int32 CLASS_CUSTOM_PROPERTY_RATING = 25408;
		public const Int32 CLASS_RATING = 25424;
		public const Int32 CLASS_CUSTOM_RATING = 25440;
		public const Int32 CLASS_MENU_HIDE = 25456;
		public const Int32 CLASS_CUSTOM_MENU_HIDE = 25472;
		/// <summary>
		/// CLASS_MACRO starts right after CLASS_CUSTOM_MENU_HIDE (25472). It begins a run numbered
		/// by one that ends at CLASS_DATASET_REFERENCE (25487), so 25488 is the first value above
		/// this run with no name.
		/// </summary>
		public const Int32 CLASS_MACRO = 25473;
		public const Int32 CLASS_MACRO_SUBTYPE_CONFIG = 25474;
		public const Int32 CLASS_MACRO_COMMAND = 25475;
		public const Int32 CLASS_MACRO_VALIDRESPONSE = 25476;
		public const Int32 CLASS_MACRO_ERRORRESPONSE = 25477;
		public const Int32 CLASS_MACRO_FILTER = 25478;
		public const Int32 CLASS_MACRO_REQUIRED = 25479;
		public const Int32 CLASS_MACRO_PARAM_MAPPING = 25480;
		public const Int32 CLASS_MACRO_PARAM_MAPPING_LIST = 25481;
		public const Int32 CLASS_GLOBAL = 25482;
		public const Int32 CLASS_GLOBAL_VALUES = 25483;
		public const Int32 CLASS_DATASET = 25484;
		public const Int32 CLASS_DATASET_COLUMN = 25485;
		public const Int32 CLASS_DATASET_DATA = 25486;
		public const Int32 CLASS_DATASET_REFERENCE = 25487;
		/// <summary>
		/// SYSTEM (4096) begins a group whose members are spread over several declarations. TEST
		/// (5120) and SCHEDULE (5376) are declared before DBSYSTEM (4352), even though DBSYSTEM is
		/// numerically smaller.
		/// </summary>
		public const Int32 SYSTEM = 4096;
		public const Int32 DBSYSTEMDATA = 4128;
		public const Int32 PRODUCT = 4129;
		public const Int32 PRODUCTLOG = 4130;
		public const Int32 TEST = 5120;
		public const Int32 TEST1 = 5121;
		public const Int32 SCHEDULE = 5376;
		public const Int32 SCTASK = 5392;
		public const Int32 SCSCHEDTASK = 5408;
		/// <summary>
		/// DBSYSTEM through SYSTEMSTATUS take consecutive values from 4352 to 4357. They lie
		/// between PRODUCTLOG (4130) and TEST (5120), away from the other SYSTEM codes.
		/// </summary>
		public const Int32 DBSYSTEM = 4352;
		public const Int32 DISTRIBUTION = 4353;
		public const Int32 MASSDATAPOSITION = 4354;
		public const Int32 SITEIMPORTEVENT = 4355;
		public const Int32 BACKUPSTATE = 4356;
		public const Int32 SYSTEMSTATUS = 4357;
		/// <summary>
		/// The TOP codes step by 16 from TOPTREENODE (28688) to TOPSCANMACRO (28992). The single
		/// skipped step is 28880, between TOPSCANEVENT (28864) and TOPPOSITION (28896).
		/// TOPSCANMACRO is the largest value in the class apart from DYNAMIC_ID.
		/// </summary>
		public const Int32 TOPTREENODE = 28688;
		public const Int32 TOPTREE = 28704;
		public const Int32 TOPRELATION = 28720;
		public const Int32 TOPSCAN = 28736;
		public const Int32 TOPSCANIPRANGE = 28752;
		public const Int32 TOPSCANMONITOR = 28768;
		public const Int32 TOPCONFIG = 28784;
		public const Int32 TOPNET = 28800;
		public const Int32 TOPCONFIGCOMMUNITY = 28816;
		public const Int32 TOPSPECIALADDRESS = 28832;
		public const Int32 TOPSCANACTION = 28848;
		public const Int32 TOPSCANEVENT = 28864;
		public const Int32 TOPPOSITION = 28896;
		public const Int32 TOPTREECONNECTION = 28912;
		public const Int32 TOPADDRESSRELATION = 28928;
		public const Int32 TOPTREEFILTER = 28944;
		public const Int32 TOPPARENTS = 28960;
		public const Int32 TOPPATHSORTING = 28976;
		public const Int32 TOPSCANMACRO = 28992;
		/// <summary>
		/// The base event parameter codes follow EVENT + 16 in type order: INT 16400, DBL 16401,
		/// STR 16402, BOOL 16403, DATE 16404, OID 16405. EVENT_LOG and EVENT_LOG_PARAM are at 16416
		/// and 16448. This layout differs from the periodic copies below, so base and periodic
		/// codes cannot be converted by one formula.
		/// </summary>
		public const Int32 EVENT = 16384;
		public const Int32 EVENT_PARAM_INT = 16400;
		public const Int32 EVENT_PARAM_DBL = 16401;
		public const Int32 EVENT_PARAM_STR = 16402;
		public const Int32 EVENT_PARAM_BOOL = 16403;
		public const Int32 EVENT_PARAM_DATE = 16404;
		public const Int32 EVENT_PARAM_OID = 16405;
		public const Int32 EVENT_LOG = 16416;
		public const Int32 EVENT_LOG_PARAM = 16448;
		public const Int32 EXTENTITY = 16480;
		public const Int32 EVENT_MESSAGE = 16512;
		public const Int32 EVENT_ALARM = 16640;
		/// <summary>
		/// Each period block (DAILY 16720, WEEKLY 16736, MONTHLY 16752, YEARLY 16768) is 16 above
		/// the one before. Inside a block, INT to OID sit at +1 to +6, LOG at +7 and LOG_PARAM at
		/// +8. For example, EVENT_PARAM_STR_MONTHLY is 16752 + 3 = 16755.
		/// </summary>
		public const Int32 EVENT_DAILY = 16720;
		public const Int32 EVENT_PARAM_INT_DAILY = 16721;
		public const Int32 EVENT_PARAM_DBL_DAILY = 16722;
		public const Int32 EVENT_PARAM_STR_DAILY = 16723;
		public const Int32 EVENT_PARAM_BOOL_DAILY = 16724;
		public const Int32 EVENT_PARAM_DATE_DAILY = 16725;
		public const Int32 EVENT_PARAM_OID_DAILY = 16726;
		public const Int32 EVENT_LOG_DAILY = 16727;
		public const Int32 EVENT_LOG_PARAM_DAILY = 16728;
		public const Int32 EVENT_WEEKLY = 16736;
		public const Int32 EVENT_PARAM_INT_WEEKLY = 16737;
		public const Int32 EVENT_PARAM_DBL_WEEKLY = 16738;
		public const Int32 EVENT_PARAM_STR_WEEKLY = 16739;
		public const Int32 EVENT_PARAM_BOOL_WEEKLY = 16740;
		public const Int32 EVENT_PARAM_DATE_WEEKLY = 16741;
		public const Int32 EVENT_PARAM_OID_WEEKLY = 16742;
		public const Int32 EVENT_LOG_WEEKLY = 16743;
		public const Int32 EVENT_LOG_PARAM_WEEKLY = 16744;
		public const Int32 EVENT_MONTHLY = 16752;
		public const Int32 EVENT_PARAM_INT_MONTHLY = 16753;
		public const Int32 EVENT_PARAM_DBL_MONTHLY = 16754;
		public const Int32 EVENT_PARAM_STR_MONTHLY = 16755;
		public const Int32 EVENT_PARAM_BOOL_MONTHLY = 16756;
		public const Int32 EVENT_PARAM_DATE_MONTHLY = 16757;
		public const Int32 EVENT_PARAM_OID_MONTHLY = 16758;
		public const Int32 EVENT_LOG_MONTHLY = 16759;
		public const Int32 EVENT_LOG_PARAM_MONTHLY = 16760;
		public const Int32 EVENT_YEARLY = 16768;
		public const Int32 EVENT_PARAM_INT_YEARLY = 16769;
		public const Int32 EVENT_PARAM_DBL_YEARLY = 16770;
		public const Int32 EVENT_PARAM_STR_YEARLY = 16771;
		public const Int32 EVENT_PARAM_BOOL_YEARLY = 16772;
		public const Int32 EVENT_PARAM_DATE_YEARLY = 16773;
		public const Int32 EVENT_PARAM_OID_YEARLY = 16774;
		public const Int32 EVENT_LOG_YEARLY = 16775;
		public const Int32 EVENT_LOG_PARAM_YEARLY = 16776;
		/// <summary>
		/// The INV block starts at INVLICENSES (17696), then jumps to 17701. Within the block,
		/// 17715 and 17726 to 17727 have no name. The AGTNETFLOW codes share this range with the
		/// INV codes rather than having a separate block.
		/// </summary>
		public const Int32 INVLICENSES = 17696;
		public const Int32 INVINTPROPERTIES = 17701;
		public const Int32 INVSTRINGPROPERTIES = 17702;
		public const Int32 DELETETIMEOUT = 17703;
		public const Int32 COSTCENTRE = 17704;
		public const Int32 COSTCENTRENODE = 17706;
		public const Int32 INVSRVSETTINGS = 17707;
		public const Int32 SWPROCESSWHAT = 17708;
		public const Int32 SWPROCESSWHERE = 17709;
		public const Int32 SWINSTALLEDWHAT = 17710;
		public const Int32 SWINSTALLEDWHERE = 17711;
		public const Int32 INVAGENTSTATUS = 17712;
		public const Int32 INVASSET = 17713;
		public const Int32 INVCONTRACT = 17714;
		public const Int32 INVPORTDESCR = 17716;
		public const Int32 INVHWMEMORY = 17717;
		public const Int32 INVHWPROCESSOR = 17718;
		public const Int32 INVHWPORT = 17719;
		public const Int32 INVHWPROCESSORRANGE = 17720;
		public const Int32 INVSTDSWLIST = 17721;
		public const Int32 INVASSETLOG = 17722;
		public const Int32 AGTNETFLOW = 17723;
		public const Int32 AGTNETFLOWROUTERTRAFFIC = 17724;
		public const Int32 INVPROTOCOLDESCR = 17725;
		public const Int32 AGTNETFLOWAPP = 17728;
		public const Int32 AGTNETFLOWAPPPORTS = 17729;
		public const Int32 AGTNETFLOWINTERFACES = 17730;
		public const Int32 INVASSETCONTRACT = 17731;
		public const Int32 INVCONTRACTLOG = 17732;
		public const Int32 INVCONTRACTTYPE = 17733;
		public const Int32 INVFILE = 17734;
		public const Int32 INVFILETYPE = 17735;
		/// <summary>
		/// The typed property codes run 21760 to 21766 in the order int, string, binary, double,
		/// bool, date-time and uuid. The TRAPSRV codes continue directly at 21767 to 21769, so
		/// there is no spare value between the two groups.
		/// </summary>
		public const Int32 INTPROPERTIES = 21760;
		public const Int32 STRINGPROPERTIES = 21761;
		public const Int32 BINPROPERTIES = 21762;
		public const Int32 DOUBLEPROPERTIES = 21763;
		public const Int32 BOOLPROPERTIES = 21764;
		public const Int32 DATETIMEPROPERTIES = 21765;
		public const Int32 UUIDPROPERTIES = 21766;
		public const Int32 TRAPSRV_SETTINGS = 21767;
		public const Int32 TRAPSRV_NODEFILTER = 21768;
		public const Int32 TRAPSRV_MESSAGEFILTER = 21769;
		/// <summary>
		/// NONE is 0, which GE_OT_NODE also uses. A test against NONE is therefore also true for
		/// GE_OT_NODE.
		/// </summary>
		public const Int32 NONE = 0;
		public const Int32 OBJECT_INFO = 16;
		/// <summary>
		/// DYNAMIC, DYNAMIC_PROP, DYNAMIC_INDEX, DYNAMIC_PROPSORT and ERROR (48 to 80) share the
		/// range below 4096 with OBJECT_INFO (16). Their spacing is uneven: 16, then 8, then 4,
		/// then 4.
		/// </summary>
		public const Int32 DYNAMIC = 48;
		public const Int32 DYNAMIC_PROP = 64;
		public const Int32 DYNAMIC_INDEX = 72;
		public const Int32 DYNAMIC_PROPSORT = 76;
		public const Int32 ERROR = 80;
		/// <summary>
		/// DYNAMIC_ID is 65536, which is 2 to the 16th power. It is larger than every other value
		/// declared here and still fits easily in an Int32.
		/// </summary>
		public const Int32 DYNAMIC_ID = 65536;
		/// <summary>
		/// ERM_MIN_VALUE has the same value as USER (9472). The named run from USER to
		/// ERMKBMANAGEMENTAREA (9832) also holds names without the ERM prefix, such as
		/// INVCOSTCENTREID, SW_GROUPNAMES, SOFTSWLICENSE, USERPROFILE and the SCW codes. A prefix
		/// test and a range test against these bounds would therefore sort those codes differently.
		/// </summary>
		public const Int32 ERM_MIN_VALUE = 9472;
		public const Int32 USER = 9472;
		public const Int32 ERMTREE = 9473;
		public const Int32 ERMTREEIMAGE = 9474;
		public const Int32 ERMTREEENTRY = 9475;
		public const Int32 ERMGROUP = 9476;
		public const Int32 ERMGROUPRIGHT = 9477;
		public const Int32 ERMGROUPUSER = 9478;
		public const Int32 ERMPROGRAM = 9479;
		public const Int32 ERMPROGRAMRIGHT = 9480;
		public const Int32 ERMRIGHT = 9481;
		public const Int32 ERMTREEPERMISSION = 9482;
		public const Int32 ERMTREESTRUCTURE = 9483;
		public const Int32 ERMUSERDATA = 9484;
		public const Int32 ERMCOMPANY = 9485;
		public const Int32 ERMFORM = 9486;
		/// <summary>
		/// ERMREPORT is 9488, and 9487 has no name here after ERMFORM (9486). This is one of the
		/// unnamed values inside the ERM bounds that a new code could take.
		/// </summary>
		public const Int32 ERMREPORT = 9488;
		public const Int32 ERMREPORTRUN = 9489;
		public const Int32 ERMREPORTRUNPAR = 9490;
		public const Int32 ERMCUSTOMERGROUP = 9491;
		public const Int32 ERMCUSTOMERGROUPCOMPANY = 9492;
		public const Int32 ERMDMCATALOG = 9493;
		public const Int32 ERMDMFOLDER = 9494;
		public const Int32 ERMHOLIDAY = 9495;
		public const Int32 ERMACTIONTYPE = 9496;
		public const Int32 ERMLOCATION = 9497;
		public const Int32 ERMHOLIDAYLOCATION = 9498;
		public const Int32 ERMCOSTCENTER = 9499;
		public const Int32 ERMERROR = 9500;
		public const Int32 ERMHOLIDAYGROUP = 9501;
		public const Int32 ERMEVENTFILTERMIC = 9502;
		public const Int32 ERMKBPAR = 9503;
		public const Int32 ERMPICTURE = 9504;
		public const Int32 ERMCATEGORYKB = 9505;
		public const Int32 ERMMAPGROUPMIC = 9506;
		public const Int32 ERMWHITEBOARDTASK = 9507;
		public const Int32 ERMKBLINK = 9508;
		public const Int32 ERMTDESCRIPTION = 9509;
		public const Int32 ERMCATEGORYTYPE = 9510;
		public const Int32 ERMFILTER = 9511;
		public const Int32 ERMFILTERRULE = 9512;
		public const Int32 ERMFORMFIELD = 9513;
		public const Int32 ERMDEPENDENCYRULES = 9514;
		public const Int32 ERMESHISTORY = 9515;
		public const Int32 ERMDEPENDENCIES = 9516;
		public const Int32 ERMUSEREVENTFILTER = 9517;
		public const Int32 ERMTASKPAR = 9518;
		public const Int32 ERMMICIP = 9519;
		public const Int32 ERMAPPOINTMENT = 9520;
		public const Int32 ERMCATEGORY = 9521;
		public const Int32 ERMDOC = 9522;
		public const Int32 ERMDOCPAR = 9523;
		public const Int32 ERMWORKHOURS = 9524;
		public const Int32 RECRUITINGLOG = 9525;
		public const Int32 ERMLANGUAGE = 9526;
		public const Int32 ERMDMDOCUMENT = 9527;
		public const Int32 ERMDMFOLDERDOCUMENT = 9528;
		public const Int32 ERMUSERAPPOINTMENT = 9529;
		public const Int32 ERMUSERFILTER = 9530;
		public const Int32 ERMCATEGORYCATEGORYTYPE = 9531;
		public const Int32 ERMCONNECTIONTYPE = 9532;
		public const Int32 ERMSEVERITY = 9533;
		public const Int32 ERMWEEKDAY = 9534;
		public const Int32 ERMCATEGORYGROUP = 9535;
		public const Int32 ERMREPORTQUERY = 9536;
		public const Int32 ERMREPORTDOWNTIME = 9537;
		public const Int32 ERMDESCRIPTION = 9538;
		public const Int32 ERMFOLDER = 9539;
		public const Int32 ERMFRAME = 9540;
		public const Int32 ERMNEWSFOLDERGROUP = 9541;
		public const Int32 ERMHELP = 9542;
		public const Int32 ERMFORMFIELDTMP = 9543;
		public const Int32 ERMFORMTDESCRIPTION = 9544;
		public const Int32 ERMREPRESENTATIVE = 9545;
		public const Int32 ERMREPRESENTATIVEGROUP = 9546;
		public const Int32 ERMSELECT = 9547;
		public const Int32 ERMHELPENTRY = 9548;
		public const Int32 ERMJOB = 9549;
		public const Int32 ERMVERSION = 9550;
		public const Int32 ERMJOBDESCRIPTION = 9551;
		public const Int32 ERMJOBPAR = 9552;
		public const Int32 ERMMAP = 9553;
		public const Int32 ERMDESCRIPTIONMAP = 9554;
		public const Int32 ERMFRAMEMAP = 9555;
		public const Int32 ERMMICTYPECLASS = 9556;
		public const Int32 ERMMAPPERMISSION = 9557;
		public const Int32 ERMMESSAGETYPE = 9558;
		public const Int32 ERMMODULE = 9559;
		public const Int32 ERMMAILTEMPLATE = 9560;
		public const Int32 ERMLIST = 9561;
		public const Int32 ERMNODETYPE = 9562;
		public const Int32 ERMNODE = 9563;
		public const Int32 ERMNODECONNECTION = 9564;
		public const Int32 ERMNODEMAP = 9565;
		public const Int32 ERMNODEMENU = 9566;
		public const Int32 ERMAPPMANPROPERTY = 9567;
		public const Int32 ERMNEARNESSTYPE = 9568;
		public const Int32 ERMMICDEPENDENCY = 9569;
		public const Int32 ERMNOTE = 9570;
		public const Int32 ERMLINE = 9571;
		public const Int32 ERMLINEMAP = 9572;
		public const Int32 ERMPRIORITY = 9573;
		public const Int32 ERMTASKTYPE = 9574;
		public const Int32 ERMSOUCE = 9575;
		public const Int32 ERMEVENTTYPE = 9576;
		public const Int32 ERMLISTUSER = 9577;
		public const Int32 ERMLISTGROUP = 9578;
		public const Int32 ERMTASKTYPEPAR = 9579;
		public const Int32 ERMLISTFIELDTYPE = 9580;
		public const Int32 ERMLISTFIELD = 9581;
		public const Int32 ERMLISTFIELDFLAG = 9582;
		public const Int32 ERMDEMOPN = 9583;
		public const Int32 ERMDEMOPNMIC = 9584;
		public const Int32 ERMDEMOPATH = 9585;
		public const Int32 ERMDEMOPATHMIC = 9586;
		public const Int32 ERMTASKTYPEMAILTEMPLATE = 9587;
		public const Int32 ERMMICFUNCTIONTYPE = 9588;
		public const Int32 ERMTASKTYPEFORM = 9589;
		public const Int32 ERMTASKTYPESTATE = 9590;
		public const Int32 ERMLISTLISTFIELD = 9591;
		public const Int32 ERMMICTYPE = 9592;
		public const Int32 ERMMICTYPEMICTYPECLASS = 9593;
		public const Int32 ERMEVENTCATEGORY = 9594;
		public const Int32 ERMKBTYPE = 9595;
		public const Int32 ERMKBTYPEFORM = 9596;
		public const Int32 ERMCOMPANYTYPE = 9597;
		public const Int32 ERMEVENTFILTERSOURCEMINOR = 9598;
		public const Int32 ERMMICMICFUNCTIONTYPE = 9599;
		public const Int32 ERMDMDOCUMENTREAD = 9600;
		public const Int32 ERMMANDANT = 9601;
		public const Int32 ERMMAILBOX = 9602;
		public const Int32 ERMDMFOLDERPERMISSION = 9603;
		public const Int32 ERMDMFOLDERSUBSCRIBE = 9604;
		public const Int32 ERMUSERPAR = 9605;
		public const Int32 ERMUSERDATARIGHT = 9606;
		/// <summary>
		/// INVCOSTCENTREID through SOFTSWLICENSE (9607 to 9612) take slots in the middle of the ERM
		/// numbering. They sit inside the range bounded by ERM_MIN_VALUE and ERM_MAX_VALUE despite
		/// their prefixes.
		/// </summary>
		public const Int32 INVCOSTCENTREID = 9607;
		public const Int32 INVCOSTCENTRENAMES = 9608;
		public const Int32 INVDISTRTABLE = 9609;
		public const Int32 SW_GROUPNAMES = 9610;
		public const Int32 SW_IDGROUPS = 9611;
		public const Int32 SOFTSWLICENSE = 9612;
		public const Int32 ERMMAPGROUP = 9613;
		public const Int32 ERMEST = 9614;
		public const Int32 ERMAREACODE = 9615;
		public const Int32 ERMDMSEARCHSTATISTIC = 9616;
		public const Int32 ERMEVENT = 9617;
		public const Int32 ERMKBHIT = 9618;
		public const Int32 ERMSYSLOG = 9619;
		public const Int32 ERMKEYUSER = 9620;
		public const Int32 ERMCOUSER = 9621;
		public const Int32 ERMRMS = 9622;
		public const Int32 ERMCONTACTGROUP = 9623;
		public const Int32 ERMCONTACTGROUPCOMPANY = 9624;
		public const Int32 ERMCONTACTGROUPUSERDATA = 9625;
		public const Int32 ERMUSERDATAADD = 9626;
		public const Int32 ERMCUSTFUNC = 9627;
		public const Int32 ERMCUSTFUNCMICTYPE = 9628;
		public const Int32 ERMCUSTFUNCMICTYPECLASS = 9629;
		public const Int32 ERMICONMAP = 9630;
		public const Int32 ERMEVENTFILTER = 9631;
		public const Int32 ERMEVENTFILTERMAP = 9632;
		public const Int32 ERMEVENTFILTERCATEGORY = 9633;
		public const Int32 ERMMESSAGE = 9634;
		public const Int32 ERMEVENTFILTERSEVERITY = 9635;
		public const Int32 ERMTEXT = 9636;
		public const Int32 ERMTEXTTDESCRIPTION = 9637;
		public const Int32 ERMEVENTCLASS = 9638;
		public const Int32 ERMEVCLASSEST = 9639;
		public const Int32 ERMEVLOGRELTEMPLATE = 9640;
		public const Int32 ERMTASK = 9641;
		public const Int32 ERMSCHEDULE = 9642;
		public const Int32 ERMTIMERANGEECEST = 9643;
		public const Int32 ERMRECRUITINGDATA = 9644;
		public const Int32 ERMRECRUITINGPAR = 9645;
		public const Int32 ERMEVENTSETTEMPLATE = 9646;
		public const Int32 ERMSTATE = 9647;
		public const Int32 ERMREACTION = 9648;
		public const Int32 ERMESHISTORYEVENT = 9649;
		public const Int32 ERMMAPESTREACTION = 9650;
		public const Int32 ERMREACTIONLOG = 9651;
		public const Int32 ERMACTION = 9652;
		public const Int32 ERMCOMPANYFILE = 9653;
		public const Int32 ERMMICTEMPLATE = 9654;
		public const Int32 ERMAPPMANPROPERTYMICTEMPLATE = 9655;
		public const Int32 ERMMICTEMPLATEDEPENDENCY = 9656;
		public const Int32 ERMNEWS = 9657;
		public const Int32 ERMNEWSINTERNET = 9658;
		public const Int32 ERMTASKLOG = 9659;
		public const Int32 ERMMICTEMPLATEMICTEMPLATE = 9660;
		public const Int32 ERMUSERNEWS = 9661;
		public const Int32 ERMNEWSTMP = 9662;
		public const Int32 ERMUSERNEWSTMP = 9663;
		public const Int32 ERMKB = 9664;
		public const Int32 ERMKBURI = 9665;
		public const Int32 ERMKBFILE = 9666;
		public const Int32 ERMEVENTFILTERCLASS = 9667;
		public const Int32 ERMMIC = 9668;
		public const Int32 ERMMICMAP = 9669;
		public const Int32 ERMHELPDESK = 9670;
		public const Int32 ERMMAILTEMPLATEASSIGN = 9671;
		public const Int32 ERMCOMPANYPROJECT = 9672;
		public const Int32 ERMCATEGORYPROJECT = 9673;
		public const Int32 ERMWHITEBOARD = 9674;
		public const Int32 ERMREPRESENTATIVETASK = 9675;
		public const Int32 ERMMICCONNECTION = 9676;
		public const Int32 ERMNPATHPROP = 9677;
		public const Int32 ERMNPATHPROPMIC = 9678;
		public const Int32 ERMMICMIC = 9679;
		public const Int32 ERMWHITEBOARDLOG = 9680;
		public const Int32 ERMMICMAC = 9681;
		public const Int32 ERMFILE = 9682;
		public const Int32 ERMFAQ = 9683;
		public const Int32 ERMESCALATION = 9684;
		public const Int32 ERMRESPONSETIME = 9685;
		public const Int32 ERMREPORTLAYOUTPROFILE = 9686;
		public const Int32 ERMREPORTIMAGE = 9687;
		public const Int32 ERMREPORTTEXT = 9688;
		public const Int32 ERMREPORTPAR = 9689;
		public const Int32 ERMFORMFIELDTYPE = 9690;
		public const Int32 ERMPROPERTYTYPE = 9691;
		public const Int32 ERMFORMFIELDTYPEPROPERTYTYPE = 9692;
		public const Int32 ERMEVENTFILELINK = 9693;
		/// <summary>
		/// ERMSELECTDATA is 9695, and 9694 has no name, since ERMEVENTFILELINK is 9693.
		/// </summary>
		public const Int32 ERMSELECTDATA = 9695;
		public const Int32 ERMSKILLCATEGORY = 9696;
		public const Int32 ERMSKILLCATEGORYDATA = 9697;
		public const Int32 ERMSKILLEXPERIENCE = 9698;
		public const Int32 ERMSKILLEXPERIENCEDATA = 9699;
		public const Int32 ERMSKILLRANKDATA = 9700;
		public const Int32 ERMSKILLRANK = 9701;
		public const Int32 ERMMICMAPPINGTMP = 9702;
		public const Int32 ERMWORKFLOW = 9703;
		public const Int32 ERMWORKFLOWGROUP = 9704;
		public const Int32 ERMWORKFLOWUSER = 9705;
		public const Int32 ERMUSERDATACOMPANY = 9706;
		public const Int32 ERMCOSTOBJECT = 9707;
		public const Int32 ERMSAPSYSTEM = 9708;
		public const Int32 ERMSAPUSAGE = 9709;
		public const Int32 ERMCOSTOBJECTCOSTELEMENT = 9710;
		public const Int32 ERMPRODUCT = 9711;
		public const Int32 ERMUSERPRODUCT = 9712;
		/// <summary>
		/// USERPROFILE starts at 9728 after an unnamed stretch from 9713 to 9727. Its four codes
		/// run to 9731, and 9732 to 9743 are unnamed before ERMFOFORUM (9744).
		/// </summary>
		public const Int32 USERPROFILE = 9728;
		public const Int32 USERRIGHT = 9729;
		public const Int32 USER_KEEPON_PROFILE = 9730;
		public const Int32 USER_STATION_PROFILE = 9731;
		public const Int32 ERMFOFORUM = 9744;
		public const Int32 ERMFOTOPIC = 9745;
		public const Int32 ERMFOREPLY = 9746;
		public const Int32 ERMFOLOG = 9747;
		public const Int32 ERMFOLOGTYPE = 9748;
		public const Int32 ERMFOFORUMLOG = 9749;
		public const Int32 ERMFOTOPICLOG = 9750;
		public const Int32 ERMFOREPLYLOG = 9751;
		public const Int32 ERMFORIGHT = 9752;
		public const Int32 ERMFOFORUMUSERDATARIGHT = 9753;
		public const Int32 ERMFONOTIFICATION = 9754;
		public const Int32 ERMFOFORUMCUSTOMERGROUPRIGHT = 9755;
		public const Int32 ERMFOFORUMCONTACTGROUPRIGHT = 9756;
		public const Int32 ERMFOTOPICCUSTOMERGROUPRIGHT = 9757;
		public const Int32 ERMFOTOPICCONTACTGROUPRIGHT = 9758;
		public const Int32 ERMFOTOPICUSERDATARIGHT = 9759;
		public const Int32 ERMFOTOPICREAD = 9760;
		public const Int32 ERMFOFORUMCONTACTGROUPNOTIFICATION = 9761;
		public const Int32 ERMFOFORUMCUSTOMERGROUPNOTIFICATION = 9762;
		public const Int32 ERMFOFORUMUSERDATANOTIFICATION = 9763;
		public const Int32 ERMFOFORUMUSERDATAFAVORITES = 9764;
		public const Int32 ERMFOIMAGE = 9765;
		public const Int32 ERMFOTOPICIMAGE = 9766;
		public const Int32 ERMUSERAUTHENTICATION = 9767;
		public const Int32 ERMUSERGROUPAUTHENTICATION = 9768;
		public const Int32 ERMGROUPPRIVILEGE = 9769;
		public const Int32 ERMFORMPROJECT = 9770;
		public const Int32 ERMCALLTYPEPROJECT = 9771;
		public const Int32 ERMCOMPANYPAR = 9772;
		public const Int32 ERMENTITYTYPES = 9773;
		public const Int32 ERMENTITYHIERARCHY = 9774;
		public const Int32 ERMASSETNAME = 9775;
		public const Int32 ERMASSETMIC = 9776;
		public const Int32 ERMSYSLOGTYPE = 9777;
		public const Int32 ERMTRANSACTION = 9778;
		public const Int32 ERMCOMPANYSELECT = 9779;
		public const Int32 ERMUSERMAPPING = 9780;
		public const Int32 ERMPRIVILEGE = 9781;
		/// <summary>
		/// SCWCURRENTPOSITION is 9783 while ERMPRIVILEGE is 9781, so 9782 has no name here. The SCW
		/// codes are mixed into the ERM numbering, like the INV and SW codes.
		/// </summary>
		public const Int32 SCWCURRENTPOSITION = 9783;
		public const Int32 ERMMANAGEMENTAREA = 9784;
		public const Int32 ERMMANAGEMENTAREAPROJECT = 9785;
		public const Int32 ERMMANAGEMENTAREAGROUP = 9786;
		public const Int32 SCWCUSTOMPARAM = 9787;
		public const Int32 SCWTEMPGROUPINFO = 9788;
		public const Int32 ERMDISPLAYRANGE = 9789;
		public const Int32 ERMCOMPONENTTYPESWINSTALLEDWHAT = 9790;
		public const Int32 ERMBUSINESSRULE = 9791;
		public const Int32 ERMBUSINESSRULEREACTION = 9792;
		public const Int32 ERMBUSINESSSTATE = 9793;
		public const Int32 ERMMAPBUSINESSRULE = 9794;
		public const Int32 ERMMAPMICBUSINESSSTATE = 9795;
		public const Int32 ERMMICCALCDATA = 9796;
		public const Int32 ERMIMPACT = 9797;
		public const Int32 ERMPROBLEM = 9798;
		public const Int32 ERMPROBLEMCATEGORY = 9799;
		public const Int32 ERMPROBLEMLOG = 9800;
		public const Int32 ERMPROBLEMTASK = 9801;
		public const Int32 ERMAUTHORIZATION = 9802;
		public const Int32 ERMAUTHORIZATIONGROUP = 9803;
		public const Int32 ERMAUTHORIZATIONTASK = 9804;
		public const Int32 ERMWORKFLOWTYPE = 9805;
		public const Int32 ERMWORKFLOWIMAGE = 9806;
		public const Int32 ERMPACKAGE = 9807;
		public const Int32 ERMPACKAGEITEM = 9808;
		public const Int32 ERMPROBLEMKB = 9809;
		public const Int32 ERMERMRFC = 9810;
		public const Int32 ERMCATEGORYUSERGROUP = 9811;
		public const Int32 INVASSETPAR = 9812;
		public const Int32 ERMAGENTUSER = 9813;
		public const Int32 ERMBUSINESSRULEREACTIONTEMPLATE = 9814;
		public const Int32 ERMNMGROUPFORM = 9815;
		public const Int32 ERMFORMSERVERFUNCTION = 9816;
		public const Int32 ERMFORMCLIENTFUNCTION = 9817;
		public const Int32 ERMFORMSERVERFUNCTIONCONTROL = 9818;
		public const Int32 ERMFORMCLIENTFUNCTIONCONTROL = 9819;
		public const Int32 ERMFORMCONTROL = 9820;
		/// <summary>
		/// ERMMAILBOXFILE is 9822, and 9821 is unnamed after ERMFORMCONTROL (9820).
		/// </summary>
		public const Int32 ERMMAILBOXFILE = 9822;
		public const Int32 ERMTASKTYPEREPORTPARNAME = 9823;
		public const Int32 ERMDAYLIGHTSAVINGS = 9824;
		public const Int32 ERMFAVORITE = 9825;
		public const Int32 ERMFAVORITEDATA = 9826;
		public const Int32 ERMFAVORITEGROUP = 9827;
		public const Int32 ERMFAVORITEUSERDATA = 9828;
		public const Int32 ERMCALENDAR = 9829;
		public const Int32 ERMCALENDARPROJECT = 9830;
		public const Int32 ERMCALENDARENTRY = 9831;
		public const Int32 ERMKBMANAGEMENTAREA = 9832;
		/// <summary>
		/// ERM_MAX_VALUE is 9833, one above the highest named ERM entry, ERMKBMANAGEMENTAREA
		/// (9832). A new code placed at 9833 would equal this bound. Moving the bound changes the
		/// result of every comparison against it once callers are rebuilt.
		/// </summary>
		public const Int32 ERM_MAX_VALUE = 9833;
	}
}
