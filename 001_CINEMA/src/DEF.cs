/*
 * Holds the program's shared numeric and text codes as public const fields of one class, grouped
 * by region. There are no methods and no state: other code compares stored or exchanged values
 * against these names. Some groups are plain enumerations with 0 or a negative number as an
 * unknown or invalid marker. Others are bit flags read together with a mask, and many numeric IDs
 * are paired with a display string on the next line. Because every member is const, its value is
 * copied into each assembly compiled against it, so a changed number only reaches callers that are
 * rebuilt.
 */
using System;

namespace CINEMA
{
    /// <summary>
    /// DEF declares no constructor, so the compiler supplies a public parameterless one; every
    /// member is const and is read as DEF.NAME without an instance.
    /// </summary>
    public class DEF
    {
        #region ADDRESS

        // Address types
        public const int ADR_UNKNOWN = 0;
        /// <summary>
        /// Address types run 0 to 5 with no gaps; ADR_UNKNOWN at 0 is also what an int field holds
        /// before it is assigned.
        /// </summary>
        public const int ADR_IP      = 1;
        public const int ADR_IPX     = 2;
        public const int ADR_MAC     = 3;
        public const int ADR_HOST    = 4;
        public const int ADR_ATM     = 5;

        #endregion

        #region STANDARD BASED

        // Standard based component type IDs
        public const int SBT_DEVICE          = 0;
        /// <summary>
        /// Component type IDs form a dense run from 0 to 14. SBT_DEFAULT sits apart at int.MaxValue
        /// (2147483647), far above the run, so new entries at 15, 16 and on never reach it.
        /// </summary>
        public const int SBT_PORT            = 1;
        public const int SBT_SLOT            = 2;
        public const int SBT_INTERFACE       = 3;
        public const int SBT_VLAN            = 4;
        public const int SBT_TRUNK           = 5;
        public const int SBT_MEMORY          = 6;
        public const int SBT_PROCESSOR       = 7;
        public const int SBT_POWERSUPPLY     = 8;
        public const int SBT_FAN             = 9;
        public const int SBT_USERDEFINED     = 10;
        public const int SBT_STORAGE         = 11;
        public const int SBT_WLAN            = 12;
        public const int SBT_TUNNEL          = 13;
        public const int SBT_VOICE           = 14;
        public const int SBT_DEFAULT	     = 2147483647;

        // Physical topology types
        public const int PTP_SNMP            = 0;
        /// <summary>
        /// PTP_SNMP through PTP_WINNET (0 to 4) carry the same numbers as the same-named PDT_
        /// performance column types further down. PTP_INVALID uses int.MaxValue as its out-of-range
        /// marker, as SBT_DEFAULT does.
        /// </summary>
        public const int PTP_PING            = 1;
        public const int PTP_TCP             = 2;
        public const int PTP_HTTP            = 3;
        public const int PTP_WINNET          = 4;
        public const int PTP_STATISTIC       = 5;
        public const int PTP_SEQUENCE        = 6;
        public const int PTP_PROPERTIES      = 7;
        public const int PTP_INVALID         = 2147483647;

        // Status values
        public const int STATUS_DOWN         = 0;
        /// <summary>
        /// STATUS_ here and the MST_ server values below both use 0, 1 and 2 in the same order:
        /// down or inactive, then up or active, then unknown.
        /// </summary>
        public const int STATUS_UP           = 1;
        public const int STATUS_UNKNOWN      = 2;

        #endregion

        #region TAB

        // HIVALUE types
        public const int THT_INVALID         = -1;
        /// <summary>
        /// THT_INVALID is -1, below the valid run 0 to 3, so a test of value &gt;= THT_INT
        /// separates valid types from the marker.
        /// </summary>
        public const int THT_INT             = 0;
        public const int THT_STATE           = 1;
        public const int THT_STR             = 2;
        public const int THT_COUNTER         = 3;

        #endregion

        #region HCONFIG

        // Hierarchic config comparison and replace options for each type.
        public const int HTYPE_CONTAINMASK	  = 0xf;
        /// <summary>
        /// HTYPE_CONTAINMASK keeps the low four bits, and the options inside it are bit values.
        /// Masking isolates them, e.g. 0x13 &amp; 0xf = 0x3, which has both HTYPE_CONTAINS (0x1)
        /// and HTYPE_AVAILABLE (0x2) set. HTYPE_CONTAINNNOT is 0, meaning no bit inside the mask is
        /// set.
        /// </summary>
        public const int HTYPE_CONTAINNNOT    = 0;
        public const int HTYPE_CONTAINS       = 0x1;
        public const int HTYPE_AVAILABLE      = 0x2;

        #endregion

        #region SERVER

        // Server dependent values
        public const int MST_INACTIVE        = 0;
        public const int MST_ACTIVE          = 1;
        public const int MST_UNKNOWN         = 2;

        #endregion

        #region GROUP

        // Group's ObjectType
        public const int GROUP_OT_NODE               = 0;
        public const int GROUP_OT_SOFTWARE           = 1;
        public const int GROUP_OT_SUBTYPE            = 3;
        public const int GROUP_OT_HCONFIG            = 4;
        /// <summary>
        /// GROUP_OT_HCONFIG and GROUP_OT_POLL both equal 4, so a stored 4 compares equal to either
        /// name, and the two cannot both be case labels in one switch statement. The list is not in
        /// numeric order: 2 belongs to GROUP_OT_ASSET_COSTCENTRE on the next line.
        /// </summary>
        public const int GROUP_OT_POLL               = 4;
        public const int GROUP_OT_ASSET_COSTCENTRE   = 2;
        public const int GROUP_OT_ASSET_LOCATION     = 5;
        public const int GROUP_OT_ASSET_DEPARTMENT   = 6;
        public const int GROUP_OT_ASSET_CUSTOM       = 7;
        public const int GROUP_OT_COMPANY_COSTCENTRE = 8;
        public const int GROUP_OT_COMPANY_LOCATION   = 9;
        public const int GROUP_OT_COMPANY_DEPARTMENT = 10;
        public const int GROUP_OT_USERDATA_COSTCENTRE = 11;
        public const int GROUP_OT_USERDATA_LOCATION   = 12;
        public const int GROUP_OT_USERDATA_DEPARTMENT = 13;
        public const int GROUP_OT_ASSET_SYSTEMGROUP  = 14;
        public const int GROUP_OT_ASSET_COMPONENTGROUP = 15;
        public const int GROUP_OT_ASSET_COMPONENTTYPE  = 16;
        /// <summary>
        /// Object types 0 to 17 are each used once except 4, so a new object type needs 18 or
        /// higher to stay distinct from all of them.
        /// </summary>
        public const int GROUP_OT_MACRO                = 17;

        // Group's internal ID of the root groups
        public const int GROUP_ROOT            = 0;
        /// <summary>
        /// Root group IDs are zero or negative. -6, -7 and -11 to -27 are not named as roots, and
        /// the function groups below (-13, -16, -17) fall inside that gap, so they match no
        /// GROUP_ROOT_ value.
        /// </summary>
        public const int GROUP_ROOT_CUSTOM     = -1;
        public const int GROUP_ROOT_COSTCENTRE = -2;
        public const int GROUP_ROOT_FUNCTION   = -3;
        public const int GROUP_ROOT_HISTORY    = -4;
        public const int GROUP_ROOT_SOFTWARE   = -5;
        public const int GROUP_ROOT_SITE       = -8;
        public const int GROUP_ROOT_LOCATION   = -9;
        public const int GROUP_ROOT_DEPARTMENT = -10;
        public const int GROUP_ROOT_SYSTEMGROUP = -28;
        public const int GROUP_ROOT_COMPONENTGROUP = -29;
        public const int GROUP_ROOT_COMPONENTTYPE = -30;
        public const int GROUP_ROOT_PROVISIONING  = -31;

        // Groups belonging to the function group type
        public const int FUNCTION_GROUP_ROUTER    = -13;
        /// <summary>
        /// The function group values are not listed in numeric order: HUB (-16) lies between SWITCH
        /// (-17) and ROUTER (-13).
        /// </summary>
        public const int FUNCTION_GROUP_SWITCH    = -17;
        public const int FUNCTION_GROUP_HUB       = -16;
        #endregion

        #region NODE BASIC INFO

        /// <summary>
        /// NDS_DISCOVERY is the only negative source (-2), while 2 belongs to NDS_DC. The IDS_
        /// inventory discovery set repeats these six numbers name for name, so a value from one set
        /// equals the same-named member of the other.
        /// </summary>
        public const int NDS_UNKNOWN          = 0;
        public const int NDS_AGENT            = 1;
        public const int NDS_DISCOVERY        = -2;
        public const int NDS_DC               = 2;
        public const int NDS_SNMP             = 3;
        public const int NDS_MANUAL           = 4;
        #endregion

        #region POLL

        // poll on discovery
        public const int POD_NEVER            = 0;
        /// <summary>
        /// The POD_ setting and the EFF_POD_ effective state both use 0, 1 and 2 with different
        /// names. POD_ALWAYS and EFF_POD_ENABLED share 1, but POD_NEVER is 0 while EFF_POD_DISABLED
        /// is 2, so a value must be read against the set it was taken from.
        /// </summary>
        public const int POD_ALWAYS           = 1; 
        public const int POD_ON_DEMAND        = 2;
        // poll on discovery effective
        public const int EFF_POD_NOT_RELEVANT	= 0;
        public const int EFF_POD_ENABLED  		= 1;
        public const int EFF_POD_DISABLED 		= 2;
        #endregion

        #region TELNET

        public const int CLI_TELNET       = 0;
        public const int CLI_SSH          = 1;
        #endregion

        #region ID TYPE

        // Item IDs
        public const int ID_TYPE_NETMAN    = 0;
        public const int ID_TYPE_GROUP     = 1;
        public const int ID_TYPE_NODE      = 2;
        public const int ID_TYPE_HCCONFIG  = 3;
        /// <summary>
        /// ID_TYPE_HCCONFIG and ID_TYPE_POLL both equal 3, as GROUP_OT_HCONFIG and GROUP_OT_POLL
        /// share 4; a test for 3 treats both names alike.
        /// </summary>
        public const int ID_TYPE_POLL     = 3;
        public const int ID_TYPE_HREQUEST  = 4;
        #endregion

        #region AVAILABILITY

        // Availability
        public const int AV_NOTMONITORED   = 0;
        /// <summary>
        /// From AV_FATAL (1) to AV_NORMAL (6), a smaller number names a more severe state, so the
        /// worse of two is their minimum, e.g. min(AV_MINOR 3, AV_CRITICAL 2) = 2. AV_NOTMONITORED
        /// (0) and the maintenance markers 7 and 8 lie outside that run; a plain min over values
        /// that include 0 returns AV_NOTMONITORED.
        /// </summary>
        public const int AV_FATAL          = 1;
        public const int AV_CRITICAL       = 2;
        public const int AV_MINOR          = 3;
        public const int AV_WARNING        = 4;
        public const int AV_HARMLESS       = 5;
        public const int AV_NORMAL         = 6;
        public const int AV_MAINTENANCE_BEGIN = 7;
        public const int AV_MAINTENANCE_END   = 8;

        #endregion

        #region APPLICATIONS

        // Context types
        public const int CT_SNMPNODE       = 0;
        /// <summary>
        /// Context types split by sign: 0 to 4 for the non-negative kinds and -1 to -3 for CT_BASE,
        /// CT_VERSION and CT_CMS. No number is used twice.
        /// </summary>
        public const int CT_PINGAGENT      = 1;
        public const int CT_OTHERNODE      = 2;
        public const int CT_NETWORK        = 3;
        public const int CT_GROUPING_ELEMENT = 4;
        public const int CT_BASE           = -1;
        public const int CT_VERSION        = -2;
        public const int CT_CMS            = -3;

        /// <summary>
        /// Node type values are single bits, powers of two from 1 to 256, so several can be held at
        /// once with bitwise OR and tested with AND. E.g. NT_ROUTER | NT_CANBESWITCH = 1 | 128 =
        /// 129, and 129 &amp; NT_SWITCH = 0. NT_UNKNOWN is 0, meaning no bit is set.
        /// </summary>
        public const int NT_UNKNOWN        = 0;
        public const int NT_ROUTER         = 1;
        public const int NT_SWITCH         = 2;
        public const int NT_HUB            = 4;
        public const int NT_OTHER          = 8;
        public const int NT_PING           = 16;
        public const int NT_MACONLY        = 32;
        public const int NT_CANBEROUTER    = 64;
        public const int NT_CANBESWITCH    = 128;
        public const int NT_CANBEHUB       = 256;
        #endregion

        #region MENU

        // Menu
        public const int MT_MENU           = 0;
        /// <summary>
        /// Menu item types come in three bands: 0 to 2 for menu structure, 10 to 18, and 30 to 33.
        /// 3 to 9 and 19 to 29 have no name here.
        /// </summary>
        public const int MT_POPUP          = 1;
        public const int MT_SEPARATOR      = 2;
        public const int MT_TABLE          = 10;
        public const int MT_EDIT           = 11;
        public const int MT_GRAPH          = 12;
        public const int MT_HISTORY        = 13;
        public const int MT_RUN            = 14;
        public const int MT_MACRO          = 15;
        public const int MT_SET            = 16;
        public const int MT_SEQUENCE_TABLE = 17;
        public const int MT_SEQUENCE_GRAPH = 18;
        public const int MT_WRUN           = 30;
        public const int MT_WINSPIT        = 31;
        public const int MT_LIST           = 32;
        public const int MT_CHART          = 33;

        // System management applications section ID
        public const int MTID_CONFIG		=	1;
        /// <summary>
        /// Each MTID_ section ID from 1 to 5 is paired by name only with the MTSZ_ text after it.
        /// Nothing in the class links the two, so they stay matched only if edited together.
        /// </summary>
        public const string MTSZ_CONFIG		=	"Config";
        public const int MTID_PERFORMANCE	=	2;
        public const string MTSZ_PERFORMANCE=	"Performance";
        public const int MTID_FAULT			=	3;
        public const string MTSZ_FAULT		=	"Fault";
        public const int MTID_ACCOUNTING	=	4;
        public const string MTSZ_ACCOUNTING	=	"Accounting";
        public const int MTID_SECURITY		=	5;
        public const string MTSZ_SECURITY	=	"Security";

        #endregion

        #region SNMP

        // SNMP value syntax
        public const int SNMP_SYNTAX_ID_INT32 = 2;
        /// <summary>
        /// Each SNMP_SYNTAX_ID_ is followed by its SNMP_SYNTAX_SZ_ text. The IDs are not a dense
        /// run (2, 3, 4, 6, 7, 8, 9 and 64 to 71), so they cannot index an array of the texts
        /// directly; a lookup has to match on the value.
        /// </summary>
        public const string SNMP_SYNTAX_SZ_INT32 = "integer32 (signed)";
        public const int SNMP_SYNTAX_ID_UINT32 = 71;
        public const string SNMP_SYNTAX_SZ_UINT32 = "integer32 (unsigned)";
        public const int SNMP_SYNTAX_ID_CNTR32 = 65;
        public const string SNMP_SYNTAX_SZ_CNTR32 = "counter32";
        public const int SNMP_SYNTAX_ID_GAUGE32 = 66;
        public const string SNMP_SYNTAX_SZ_GAUGE32 = "gauge32";
        public const int SNMP_SYNTAX_ID_TIMETICKS = 67;
        public const string SNMP_SYNTAX_SZ_TIMETICKS = "timetick";
        public const int SNMP_SYNTAX_ID_CNTR64 = 70;
        public const string SNMP_SYNTAX_SZ_CNTR64 = "counter64";
        public const int SNMP_SYNTAX_ID_STRING = 7;
        public const string SNMP_SYNTAX_SZ_STRING = "string";
        public const int SNMP_SYNTAX_ID_UNICODE_STRING = 9;
        public const string SNMP_SYNTAX_SZ_UNICODE_STRING = "unicode string";
        public const int SNMP_SYNTAX_ID_OCTETS = 4;
        public const string SNMP_SYNTAX_SZ_OCTETS = "octets";
        public const int SNMP_SYNTAX_ID_BITS = 3;
        public const string SNMP_SYNTAX_SZ_BITS = "bits";
        public const int SNMP_SYNTAX_ID_OPAQUE = 68;
        public const string SNMP_SYNTAX_SZ_OPAQUE = "opaque";
        public const int SNMP_SYNTAX_ID_IPADDR = 64;
        public const string SNMP_SYNTAX_SZ_IPADDR = "IP Address";
        public const int SNMP_SYNTAX_ID_NSAPADDR = 69;
        public const string SNMP_SYNTAX_SZ_NSAPADDR = "NSAP Address";
        public const int SNMP_SYNTAX_ID_OID = 6;
        public const string SNMP_SYNTAX_SZ_OID = "OID";
        public const int SNMP_SYNTAX_ID_MAPPING = 8;
        public const string SNMP_SYNTAX_SZ_MAPPING = "Mapping";

        // Do not change order!!!
        public const int UNIT_ID_NULL = 0;
        /// <summary>
        /// Unit IDs run 0 to 5 without gaps, each followed by its text, so ID and declaration
        /// position agree one to one. UNIT_ID_NULL pairs with a single dash.
        /// </summary>
        public const string UNIT_SZ_NULL = "-";
        public const int UNIT_ID_DEGREE = 1;
        public const string UNIT_SZ_DEGREE = "°C";
        public const int UNIT_ID_PERCENT = 2;
        public const string UNIT_SZ_PERCENT = "%";
        public const int UNIT_ID_SPEED = 3;
        /// <summary>
        /// UNIT_SZ_SPEED and UNIT_SZ_CAPACITY each name several scales in one string, largest
        /// first, rather than a single unit.
        /// </summary>
        public const string UNIT_SZ_SPEED = "Gbps - Mbps - Kbps";
        public const int UNIT_ID_CAPACITY = 4;
        public const string UNIT_SZ_CAPACITY = "TByte, GByte, MByte, KByte";
        public const int UNIT_ID_TIMESTAMP = 5;
        public const string UNIT_SZ_TIMESTAMP = "Timestamp";
        #endregion

        #region CASE

        // Case value calculate types
        public const int CVT_DECLARATION	= 0;
        /// <summary>
        /// The three case value calculation types take 0 to 2, with CVT_DECLARATION at 0, the value
        /// of an unassigned int.
        /// </summary>
        public const int CVT_STRING			= 1;
        public const int CVT_OID			= 2;

        // Case variable types
        public const int VDT_UNKNOWN		= 0;
        /// <summary>
        /// Case variable types run 0 to 10 without gaps. VDT_UNKNOWN is 0 and VDT_SWITCH at 10 is
        /// the highest.
        /// </summary>
        public const int VDT_CONSTANT		= 1;
        public const int VDT_VARIABLE		= 2;
        public const int VDT_FORMULA		= 3;
        public const int VDT_STRING			= 4;
        public const int VDT_INDEX			= 5;
        public const int VDT_BITSTRING		= 6;
        public const int VDT_FILTER			= 7;
        public const int VDT_EXISTS			= 8;
        public const int VDT_SPECIAL		= 9;
        public const int VDT_SWITCH         = 10;

        // VDT_SPECIAL: Standard based special value
        public const int VDS_UNKNOWN		= 0;
        /// <summary>
        /// Special value kinds run 0 to 6 with VDS_UNKNOWN at 0. VDS_FLOAT at 6 comes after the
        /// address kinds rather than next to VDS_INTEGER.
        /// </summary>
        public const int VDS_INTEGER		= 1;
        public const int VDS_STRING			= 2;
        public const int VDS_IPADDRESS		= 3;
        public const int VDS_MACADDRESS		= 4;
        public const int VDS_ATMADDRESS		= 5;
        public const int VDS_FLOAT          = 6;

        // Case variable thesholding types
        public const int VDTT_UNKNOWN		= 0;
        public const int VDTT_VALUE			= 1;
        public const int VDTT_MAXIMUM		= 2;
        public const int VDTT_SUM			= 3;

        // Raw data methods
        public const int	RM_UNKNOWN		= 0;
        /// <summary>
        /// The raw data methods take 1 to 4 in the order get, get-next, set, get-bulk, with
        /// RM_UNKNOWN at 0.
        /// </summary>
        public const int	RM_GET			= 1;
        public const int	RM_GETNEXT		= 2;
        public const int	RM_SET			= 3;
        public const int	RM_GETBULK		= 4;

        // Standard based inventory classification object 
        public const int VD_OT_CLASS			= 1;
        /// <summary>
        /// The classification object types start at 1, so 0 matches none of them.
        /// </summary>
        public const int VD_OT_CASE_VAR			= 2;
        public const int VD_OT_CASE_OP			= 3;
        public const int VD_OT_DETECT_SUBTYPE	= 4;
        public const int VD_OT_DEFINE_PROPERTY	= 5;

        // Property subtype
        public const int PROPERTY_SUBTYPE_MONO              = 0;
        public const int PROPERTY_SUBTYPE_DUAL              = 1;

        // Case variable types
        public const int CASE_OT_PROPERTY_SUBTYPE_CONFIG	  = 1;
        /// <summary>
        /// CASE_OT_ values 1 to 4 overlap the VD_OT_ values 1 to 5 under different names, e.g. 2 is
        /// both VD_OT_CASE_VAR and CASE_OT_DETECT_SUBTYPE. A value means only what the field
        /// holding it says.
        /// </summary>
        public const int CASE_OT_DETECT_SUBTYPE				  = 2;
        public const int CASE_OT_CASE                         = 3;
        public const int CASE_OT_CASE_OPERATION               = 4;

        // Different link operators
        public const int CASE_OPERATION_OT_OR                 = 1;
        /// <summary>
        /// The two link operators are 1 and 2, with no 0 member.
        /// </summary>
        public const int CASE_OPERATION_OT_AND                = 2;

        // Different valid value types
        public const int CASE_OPERATION_VT_CONST	    	  = 1;
        public const int CASE_OPERATION_VT_RANGE			  = 2;
        public const int CASE_OPERATION_VT_VAR				  = 3;
        public const int CASE_OPERATION_VT_FOR_EACH			  = 4;
        public const int CASE_OPERATION_VT_FOR_EACH_CASE	  = 5;

        // Flags for valid value intervals
        public const int VIV_VT_NOT_EQUAL					  = 1;
        /// <summary>
        /// VIV_VT_NOT_EQUAL (0x1) sits in the low nibble, while VIV_VT_CONST (0x10) and VIV_VT_VAR
        /// (0x20) sit in the next one, so they combine without overlap. E.g. NOT_EQUAL | CONST =
        /// 0x11 = 17, and value &amp; 0x30 yields the const or var part alone.
        /// </summary>
        public const int VIV_VT_CONST     					  = 0x10;
        public const int VIV_VT_VAR       					  = 0x20;

        #endregion

        #region CONVERSION METHOD

        /// <summary>
        /// Conversion methods run 0 to 9 without gaps, with CM_NOCONVERSION at 0.
        /// </summary>
        public const int CM_NOCONVERSION			= 0;
        public const int CM_BITSTRING				= 1;
        public const int CM_REVERSEBITSTRING		= 2;
        public const int CM_TRBITSTRING				= 3;
        public const int CM_REVERSETRBITSTRING		= 4;
        public const int CM_LOWERSTRING				= 5;
        public const int CM_UPPERSTRING				= 6;
        public const int CM_DOUBLEOCTETTOINT		= 7;
        public const int CM_OCTETTOSTRING			= 8;
        public const int CM_OCTETTOADDRESS			= 9;
        /// <summary>
        /// CM_MAX equals CM_OCTETTOADDRESS (9), the highest method, so the defined methods are
        /// exactly 0 through CM_MAX. A new method at 10 leaves CM_MAX behind unless CM_MAX is
        /// raised with it.
        /// </summary>
        public const int CM_MAX						= 9;

        #endregion

        #region RELATIONS

        // Relation properties
        public const int RELATION_OUTPUTTYPE_ADDRESS = 1;
        public const int RELATION_OUTPUTTYPE_SUBTYPE = 2;

        // System management topology relation types
        public const int RELATION_TYPE_PORT_MAC			= 1;
        /// <summary>
        /// Relation types 1 to 15 link port, interface and trunk with each other and with MAC, IP,
        /// ATM and VLAN. WLAN takes 16 to 20 and tunnel 21 to 25, each in the order VLAN,
        /// interface, IP, ATM, MAC, so a tunnel type is the WLAN type plus 5.
        /// </summary>
        public const int RELATION_TYPE_PORT_VLAN		= 2;
        public const int RELATION_TYPE_PORT_TRUNK		= 3;
        public const int RELATION_TYPE_PORT_INTERFACE	= 4;
        public const int RELATION_TYPE_PORT_IP			= 5;
        public const int RELATION_TYPE_PORT_ATM			= 6;
        public const int RELATION_TYPE_INTERFACE_MAC	= 7;
        public const int RELATION_TYPE_INTERFACE_IP		= 8;
        public const int RELATION_TYPE_INTERFACE_ATM	= 9;
        public const int RELATION_TYPE_TRUNK_VLAN		= 10;
        public const int RELATION_TYPE_TRUNK_INTERFACE	= 11;
        public const int RELATION_TYPE_TRUNK_MAC		= 12;
        public const int RELATION_TYPE_TRUNK_IP			= 13;
        public const int RELATION_TYPE_TRUNK_ATM		= 14;
        public const int RELATION_TYPE_INTERFACE_VLAN	= 15;
        public const int RELATION_TYPE_WLAN_VLAN		= 16;
        public const int RELATION_TYPE_WLAN_INTERFACE	= 17;
        public const int RELATION_TYPE_WLAN_IP			= 18;
        public const int RELATION_TYPE_WLAN_ATM			= 19;
        public const int RELATION_TYPE_WLAN_MAC			= 20;
        public const int RELATION_TYPE_TUNNEL_VLAN      = 21;
        public const int RELATION_TYPE_TUNNEL_INTERFACE = 22;
        public const int RELATION_TYPE_TUNNEL_IP		= 23;
        public const int RELATION_TYPE_TUNNEL_ATM       = 24;
        public const int RELATION_TYPE_TUNNEL_MAC       = 25;

        // Relation criterion types
        public const int RC_PORTTOMAC		= 1;
        /// <summary>
        /// Each relation criterion names one direction. Some pairs exist both ways, e.g.
        /// RC_PORTTOVLAN 2 and RC_VLANTOPORT 3, while links to MAC, IP and ATM appear only from the
        /// component side.
        /// </summary>
        public const int RC_PORTTOVLAN		= 2;
        public const int RC_VLANTOPORT		= 3;
        public const int RC_PORTTOTRUNK		= 4;
        public const int RC_TRUNKTOPORT		= 5;
        public const int RC_PORTTOINTERFACE	= 6;
        public const int RC_INTERFACETOPORT	= 7;
        public const int RC_PORTTOIP		= 8;
        public const int RC_PORTTOATM		= 9;
        public const int RC_INTERFACETOMAC	= 10;
        public const int RC_INTERFACETOIP	= 11;
        public const int RC_INTERFACETOATM	= 12;
        public const int RC_TRUNKTOVLAN		= 13;
        public const int RC_VLANTOTRUNK		= 14;
        public const int RC_TRUNKTOINTERFACE= 15;
        public const int RC_INTERFACETOTRUNK= 16;
        public const int RC_TRUNKTOMAC		= 17;
        public const int RC_TRUNKTOIP		= 18;
        public const int RC_TRUNKTOATM		= 19;
        public const int RC_INTERFACETOVLAN	= 20;
        public const int RC_VLANTOINTERFACE	= 21;
        public const int RC_WLANTOVLAN		= 22;
        public const int RC_VLANTOWLAN		= 23;
        public const int RC_WLANTOINTERFACE	= 24;
        public const int RC_INTERFACETOWLAN	= 25;
        public const int RC_WLANTOIP		= 26;
        public const int RC_WLANTOATM		= 27;
        public const int RC_WLANTOMAC		= 28;
        /// <summary>
        /// Tunnel criteria 29 to 35 repeat the WLAN layout 22 to 28 shifted by 7: to VLAN, from
        /// VLAN, to interface, from interface, to IP, to ATM, to MAC. E.g. RC_WLANTOMAC 28 and
        /// RC_TUNNELTOMAC 35.
        /// </summary>
        public const int RC_TUNNELTOVLAN    = 29;
        public const int RC_VLANTOTUNNEL    = 30;
        public const int RC_TUNNELTOINTERFACE = 31;
        public const int RC_INTERFACETOTUNNEL = 32;
        public const int RC_TUNNELTOIP      = 33;
        public const int RC_TUNNELTOATM     = 34;
        public const int RC_TUNNELTOMAC     = 35;

        // Index translation (relation) types
        public const int TT_UNKNOWN			= 0;
        /// <summary>
        /// These index translation types share the TT_ prefix with TT_PHYSICAL and TT_LOGICAL under
        /// TOPOLOGY TYPES, and the numbers overlap: TT_UNKNOWN and TT_PHYSICAL are both 0, and
        /// TT_NONE and TT_LOGICAL are both 1.
        /// </summary>
        public const int TT_NONE			= 1;
        public const int TT_FILE			= 2;
        public const int TT_CLASS			= 3;

        #endregion

        #region STATISTIC

        // Performance data (column) type
        public const int PDT_SNMP   = 0;
        /// <summary>
        /// PDT_SNMP to PDT_WINNET (0 to 4) equal the same-named PTP_ values. At 5 they part, with
        /// PDT_HISTORY here and PTP_STATISTIC there.
        /// </summary>
        public const int PDT_PING   = 1;
        public const int PDT_TCP    = 2;
        public const int PDT_HTTP   = 3;
        public const int PDT_WINNET = 4;
        public const int PDT_HISTORY   = 5;

        // Server value types (standard performance attributes)
        public const int SVT_ERROR_RATE          = 1;
        /// <summary>
        /// Standard attributes come in three runs of seven in the same order: combined 1 to 7,
        /// inbound 8 to 14 and outbound 15 to 21. So the inbound ID is the combined one plus 7 and
        /// the outbound one plus 14, e.g. SVT_DISCARD_RATE 5, SVT_DISCARD_RATE_IN 12,
        /// SVT_DISCARD_RATE_OUT 19.
        /// </summary>
        public const int SVT_ETHERNET_UTIL       = 2;
        public const int SVT_TOKENRING_UTIL      = 3;        
        public const int SVT_ATM_UTIL            = 4;
        public const int SVT_DISCARD_RATE        = 5;
        public const int SVT_BROADCAST_RATE      = 6;
        public const int SVT_MULTICAST_RATE      = 7;
        public const int SVT_ERROR_RATE_IN       = 8;
        public const int SVT_ETHERNET_UTIL_IN    = 9;
        public const int SVT_TOKENRING_UTIL_IN   = 10;        
        public const int SVT_ATM_UTIL_IN         = 11;
        public const int SVT_DISCARD_RATE_IN     = 12;
        public const int SVT_BROADCAST_RATE_IN   = 13;
        public const int SVT_MULTICAST_RATE_IN   = 14;
        public const int SVT_ERROR_RATE_OUT      = 15;
        public const int SVT_ETHERNET_UTIL_OUT   = 16;
        public const int SVT_TOKENRING_UTIL_OUT  = 17;        
        public const int SVT_ATM_UTIL_OUT        = 18;
        public const int SVT_DISCARD_RATE_OUT    = 19;
        public const int SVT_BROADCAST_RATE_OUT  = 20;
        public const int SVT_MULTICAST_RATE_OUT  = 21;
        #endregion

        #region COLOR RANGE

        // Color range type
        public const int CLRT_UNKNOWN            = 0;
        /// <summary>
        /// Color range types take 1 to 6, with CLRT_UNKNOWN at 0 for an unset value.
        /// </summary>
        public const int CLRT_COMPARE            = 1;
        public const int CLRT_RANGE              = 2;
        public const int CLRT_VALUE_EQUAL        = 3;
        public const int CLRT_VALUE_NOT_EQUAL    = 4;
        public const int CLRT_RATING_BEST        = 5;
        public const int CLRT_RATING_WORST       = 6;
        #endregion

        #region CLASS

        // Class performance values
        public const int CLPV_NO                 = 0;
        /// <summary>
        /// The four aggregates min, max, avg and sum take 1 to 4, with CLPV_NO at 0 for none.
        /// </summary>
        public const int CLPV_MIN                = 1;
        public const int CLPV_MAX                = 2;
        public const int CLPV_AVG                = 3;
        public const int CLPV_SUM                = 4;
        #endregion

        #region CLASS MACRO

        // Class control type
        public const int CLMT_COMMAND = 0;
        public const int CLMT_MACRO   = 1;

        // Class macro parameter methods
        public const int CLMPM_NONE    = 0;
        /// <summary>
        /// Macro parameter methods run 0 to 6 without gaps, with CLMPM_NONE at 0.
        /// </summary>
        public const int CLMPM_LIST    = 1;
        public const int CLMPM_RANGE   = 2;
        public const int CLMPM_MOPARAMETER = 3;
        public const int CLMPM_MOVARIABLE  = 4;
        public const int CLMPM_MOPROPERTY  = 5;
        public const int CLMPM_GLOBAL      = 6;

        // Class macro ID-s
        public const int MACRO_ID_TELNET_LOGIN  = -1;
        /// <summary>
        /// Built-in macro IDs are negative, so they never meet a non-negative ID. Login and logout
        /// come in pairs where logout is login minus one: -1/-2 telnet, -3/-4 SSH and -5/-6
        /// external. -7 and -8 are unnamed before the config pair -9/-10.
        /// </summary>
        public const int MACRO_ID_TELNET_LOGOUT = -2;
        public const int MACRO_ID_SSH_LOGIN     = -3;
        public const int MACRO_ID_SSH_LOGOUT    = -4;
        public const int MACRO_ID_EXT_LOGIN     = -5;
        public const int MACRO_ID_EXT_LOGOUT    = -6;
        public const int MACRO_ID_ENTER_CONFIG  = -9;
        public const int MACRO_ID_EXIT_CONFIG   = -10;

        // Class object- and management properties IDs
        public const int PROP_NAME               = 1;
        /// <summary>
        /// Property IDs start at 1 and have gaps, so a missing number is not a defined property. 1
        /// to 19 run without gaps.
        /// </summary>
        public const int PROP_DESCRIPTION        = 2;
        public const int PROP_LOCATION           = 3;
        public const int PROP_SYSTEM_CONTACT     = 4;
        public const int PROP_SERIAL_NUMBER      = 5;
        public const int PROP_TYPE               = 6;
        public const int PROP_HARDWARE_REVISION  = 7;
        public const int PROP_SOFTWARE_REVISION  = 8;
        public const int PROP_FIRMWARE_REVISION  = 9;
        public const int PROP_SPEED              = 10;
        public const int PROP_CONNECTOR          = 11;
        public const int PROP_NET_TOPOLOGY       = 12;
        public const int PROP_DUPLEX_STATE       = 13;
        public const int PROP_OPERATION_STATUS   = 14;
        public const int PROP_ADMINISTRATION_STATUS = 15;
        public const int PROP_PVID               = 16;
        public const int PROP_INTERFACE_INDEX    = 17;
        public const int PROP_SWITCH_PORT_INDEX  = 18;
        public const int PROP_SPANNING_TREE_STATUS = 19;

        /// <summary>
        /// Chassis, GBIC and the combined traffic counters take 22 to 27, with 20 and 21 unnamed.
        /// </summary>
        public const int PROP_CHASSIS_FORMAT     = 22;
        public const int PROP_GBIC               = 23;
        public const int PROP_FRAMES             = 24;
        public const int PROP_OCTETS             = 25;
        public const int PROP_DISCARDED_FRAMES   = 26;
        public const int PROP_ERRORS             = 27;

        /// <summary>
        /// 29 and 30 follow with 28 skipped, and 31 is skipped too before PROP_SSID_VISIBLE at 32.
        /// </summary>
        public const int PROP_UTILIZATION        = 29;
        public const int PROP_SIZE               = 30;
        public const int PROP_SSID_VISIBLE       = 32;
        public const int PROP_VOIP_EXTENSIONS    = 33;
        public const int PROP_AUTO_CHANNEL_DETECTION = 34;
        public const int PROP_CURRENT_CHANNEL    = 35;

        /// <summary>
        /// 43 to 57 run without gaps. 36 to 42 before this run and 58 to 60 after it are unnamed.
        /// </summary>
        public const int PROP_PEER_PERMISSION    = 43;
        public const int PROP_INACTIVITY_TIMER   = 44;
        public const int PROP_MIN_DURATION       = 45;
        public const int PROP_MAX_DURATION       = 46;
        public const int PROP_CARRIER_DELAY      = 47;
        public const int PROP_CALL_RETRIES       = 48;
        public const int PROP_RETRY_DELAY        = 49;
        public const int PROP_FAILURE_DELAY      = 50;
        public const int PROP_CONNECT_TIME       = 51;
        public const int PROP_CHARGED_UNITS      = 52;
        public const int PROP_SUCCESSFUL_CALLS   = 53;
        public const int PROP_FAILED_CALLS       = 54;
        public const int PROP_ACCEPTED_CALLS     = 55;
        public const int PROP_REFUSED_CALLS      = 56;
        public const int PROP_LAST_DISCONNECT_MESSAGE = 57;
        public const int PROP_QOS_QUEUE_MODE     = 61;

        /// <summary>
        /// The in and out error, discard, octet and frame counters take 68 to 75, in then out.
        /// Their combined counterparts are PROP_ERRORS 27, PROP_DISCARDED_FRAMES 26, PROP_OCTETS 25
        /// and PROP_FRAMES 24.
        /// </summary>
        public const int PROP_IN_ERRORS          = 68;
        public const int PROP_OUT_ERRORS         = 69;
        public const int PROP_IN_DISCARDED_FRAMES = 70;
        public const int PROP_OUT_DISCARDED_FRAMES = 71;
        public const int PROP_IN_OCTETS          = 72;
        public const int PROP_OUT_OCTETS         = 73;
        public const int PROP_IN_FRAMES          = 74;
        public const int PROP_OUT_FRAMES         = 75;
        public const int PROP_PATH_COST          = 76;
        /// <summary>
        /// PROP_AUTONEGOTIATION_STATE 88 and PROP_QOS_LEVEL 90 leave 77 to 87 and 89 unnamed.
        /// </summary>
        public const int PROP_AUTONEGOTIATION_STATE = 88;
        public const int PROP_QOS_LEVEL          = 90;
        public const int PROP_FREE               = 91;
        public const int PROP_USED               = 92;

        /// <summary>
        /// Multicast and broadcast counters use the order in, out, combined: 98 to 100, then 101 to
        /// 103.
        /// </summary>
        public const int PROP_IN_MULTICASTS      = 98;
        public const int PROP_OUT_MULTICASTS     = 99;
        public const int PROP_MULTICASTS         = 100;
        public const int PROP_IN_BROADCASTS      = 101;
        public const int PROP_OUT_BROADCASTS     = 102;
        public const int PROP_BROADCASTS         = 103;

        // Class management atributes
        public const int PROP_ERROR_RATE         = 104;
        /// <summary>
        /// The management attributes continue the property numbering at 104 to 107 instead of
        /// restarting, so they stay apart from every object property ID above.
        /// </summary>
        public const int PROP_DISCARD_RATE       = 105;
        public const int PROP_BROADCAST_RATE     = 106;
        public const int PROP_MULTICAST_RATE     = 107;
        #endregion

        #region Database alias

        /// <summary>
        /// Alias names are plain strings. ALIAS_ARCHIVE_DB is a prefix of the four period aliases,
        /// so a prefix test on "Archive" matches all five; only an exact comparison tells
        /// ArchiveDay from Archive.
        /// </summary>
        public const string ALIAS_SYSTEM_DB             = "System";
        public const string ALIAS_ERM_DB                = "ERM";
        public const string ALIAS_HISTORY_DB            = "History";
        public const string ALIAS_MIB_DB                = "Mib";
        public const string ALIAS_ARCHIVE_DB            = "Archive";		// Alias of Archive database
        public const string ALIAS_ARCHIVEDAY_DB         = "ArchiveDay";	// Alias of Archive database
        public const string ALIAS_ARCHIVEWEEK_DB        = "ArchiveWeek";	// Alias of Archive database
        public const string ALIAS_ARCHIVEMONTH_DB       = "ArchiveMonth";	// Alias of Archive database
        public const string ALIAS_ARCHIVEYEAR_DB        = "ArchiveYear";	// Alias of Archive database

        #endregion

        #region Attributes

        /// <summary>
        /// Being const, this number is copied into each compiled caller, so a new value takes
        /// effect only in assemblies rebuilt against it; the same holds for
        /// CINEMA_SERVER_INTERFACE_VER under INVENTORY.
        /// </summary>
        public const int CINEMA_ATTRIBUTE_VER = 603;

        /// <summary>
        /// Action types run 0 to 16 without gaps, with ACT_UNKNOWN at 0.
        /// </summary>
        public const int ACT_UNKNOWN        = 0;
        public const int ACT_EXECUTE        = 1;
        public const int ACT_LOG            = 2;
        public const int ACT_FORWARD        = 3;
        public const int ACT_ALARM          = 4;
        public const int ACT_PAGER          = 5;
        public const int ACT_MAIL           = 6;
        public const int ACT_REMEDY         = 7;
        public const int ACT_ADODATABASE    = 8;
        public const int ACT_COMMCENTER     = 9;
        public const int ACT_FILTERCONTROL  = 10;
        public const int ACT_HELPDESK       = 11;
        public const int ACT_FILTERGOTO     = 12;
        public const int ACT_EVENTFORWARD   = 13;
        public const int ACT_TEMPLATE       = 14;
        public const int ACT_POLLCONTROL    = 15;
        public const int ACT_AUTHENTICATE   = 16;

        #endregion

        #region Auto Discovery

        // Profile priority values
        public const int HPR_HIGH    = 1;
        /// <summary>
        /// Profile priorities rank by ascending number, HPR_HIGH 1 before HPR_NORMAL 2 before
        /// HPR_LOW 3, so an ascending sort puts high first. No member is 0.
        /// </summary>
        public const int HPR_NORMAL  = 2;
        public const int HPR_LOW     = 3;

        // Poll control type:
        public const int PCT_NODE       = 0;	// Node poll control
        /// <summary>
        /// PCT_NODE/PCT_GROUP and PCT_ENABLE/PCT_DISABLE/PCT_RESET share the PCT_ prefix and both
        /// start at 0. So PCT_NODE equals PCT_ENABLE and PCT_GROUP equals PCT_DISABLE, and the
        /// field holding a value decides which meaning applies.
        /// </summary>
        public const int PCT_GROUP      = 1;	// Group poll control

        // Poll control action
        public const int PCT_ENABLE     = 0;	// Enable poll
        public const int PCT_DISABLE    = 1;	// Disable poll
        public const int PCT_RESET      = 2;	// Reset stop-daemon counter

        // Poll control based on
        public const int AUT_ADDRESS    = 0;	// Based on address
        /// <summary>
        /// Poll control can match on three keys, 0 to 2.
        /// </summary>
        public const int AUT_NAME       = 1;	// Based on name
        public const int AUT_ALIAS      = 2;	// Based on alias

        // GRPCONFIG
        public const int ATID_UNKNOWN = -1;

        // Automatic Topology phase IDs and strings and percentage values
        public const int ATID_NOTSTARTED		=	0;
        /// <summary>
        /// Each ATID_ phase number is followed by its ATSZ_ text. Phases 0 to 37 form a dense run,
        /// the end states 99 to 102 and the entries 200 and 201 sit apart, and ATID_UNKNOWN is -1,
        /// below the run.
        /// </summary>
        public const string ATSZ_NOTSTARTED		=	"Not started";
        public const int ATID_DETECTNEW			=	1;
        public const string ATSZ_DETECTNEW		=	"Detect new nodes";
        public const int ATID_DETECTCLASS		=	2;
        public const string ATSZ_DETECTCLASS	=	"Detect node class";
        public const int ATID_IPADDRESS			=	3;
        public const string ATSZ_IPADDRESS		=	"Detect IP addresses";
        public const int ATID_HOSTNAME			=	4;
        public const string ATSZ_HOSTNAME		=	"Detect host names";
        public const int ATID_MACADDRESS		=	5;
        public const string ATSZ_MACADDRESS		=	"Detect MAC addresses";
        public const int ATID_ARP				=	6;
        public const string ATSZ_ARP			=	"Detect IP to MAC relation";
        public const int ATID_TCPPORT			=	7;
        public const string ATSZ_TCPPORT		=	"Detect TCP ports";
        public const int ATID_HTTP				=	8;
        public const string ATSZ_HTTP			=	"Detect HTTP server";
        public const int ATID_SUBTYPE			=	9;
        public const string ATSZ_SUBTYPE		=	"Scan Managed Objects";
        public const int ATID_SETUUID			=	10;
        public const string ATSZ_SETUUID		=	"Setting Managed Object UUID";
        public const int ATID_GROUPS			=	11;
        public const string ATSZ_GROUPS			=	"Detect function groups";
        public const int ATID_INVENTORY			=	12;
        public const string ATSZ_INVENTORY		=	"Scan Managed Object inventory data";
        public const int ATID_SAVEBASENODES		=	13;
        public const string ATSZ_SAVEBASENODES	=	"Saving nodes";
        public const int ATID_RESETTOPOLOGY		=	14;
        public const string ATSZ_RESETTOPOLOGY	=	"Reset topology";
        public const int ATID_RELATIONS			=	15;
        public const string ATSZ_RELATIONS		=	"Scan topology";
        public const int ATID_INTERNALRELATION	=	16;
        public const string ATSZ_INTERNALRELATION=	"Scan internal relations";
        public const int ATID_EXTERNALRELATION	=	17;
        public const string ATSZ_EXTERNALRELATION=	"Scan external relations";
        public const int ATID_SORTRELATION		=	18;
        public const string ATSZ_SORTRELATION	=	"Sorting relations";
        public const int ATID_SAVETOPOLOGY		=	19;
        public const string ATSZ_SAVETOPOLOGY	=	"Saving topology";
        public const int ATID_CREATETREES		=	20;
        public const string ATSZ_CREATETREES	=	"Create trees";
        public const int ATID_SAVETREES			=	21;
        public const string ATSZ_SAVETREES		=	"Saving trees";
        public const int ATID_SAVEINVENTORY		=	22;
        public const string ATSZ_SAVEINVENTORY	=	"Saving inventory data";
        public const int ATID_SORTACTIVENODES	=	23;
        public const string ATSZ_SORTACTIVENODES	=	"Sorting active nodes";
        public const int ATID_SAPPORT			=	24;
        public const string ATSZ_SAPPORT		=	"Detect SAP ports";
        public const int ATID_SAVEEXTENDEDNODES	=	25;
        /// <summary>
        /// ATSZ_SAVEBASENODES (13) and ATSZ_SAVEEXTENDEDNODES (25) carry the same text, so a phase
        /// cannot be found again from its text alone; only the ID tells them apart.
        /// </summary>
        public const string ATSZ_SAVEEXTENDEDNODES	=	"Saving nodes";
        public const int ATID_SAVETOPOLOGYNODES		=	26;
        public const string ATSZ_SAVETOPOLOGYNODES	=	"Saving topology nodes";
        public const int ATID_BASICINVENTORY	=	27;
        public const string ATSZ_BASICINVENTORY	=	"Scan basic inventory data";
        public const int ATID_INITIALIZINGSCAN	=	28;
        public const string ATSZ_INITIALIZINGSCAN	=	"Initializing scan";
        public const int ATID_INITIALIZINGBASESCAN		=	29;
        public const string ATSZ_INITIALIZINGBASESCAN	=	"Initializing base information scan";
        public const int ATID_INITIALIZINGEXTENDEDSCAN	=	30;
        public const string ATSZ_INITIALIZINGEXTENDEDSCAN	=	"Initializing extended information scan";
        public const int ATID_INITIALIZINGINVENTORYSCAN		=	31;
        public const string ATSZ_INITIALIZINGINVENTORYSCAN	=	"Initializing inventory scan";
        public const int ATID_INITIALIZINGTOPOLOGYSCAN		=	32;
        public const string ATSZ_INITIALIZINGTOPOLOGYSCAN	=	"Initializing topology scan";
        public const int ATID_INITIALIZINGTOPOLOGYSORT		=	33;
        public const string ATSZ_INITIALIZINGTOPOLOGYSORT	=	"Initializing topology sorting";
        public const int ATID_INITIALIZINGTREESORT			=	34;
        public const string ATSZ_INITIALIZINGTREESORT		=	"Initializing tree sorting";
        public const int ATID_NETMASK			=	35;
        public const string ATSZ_NETMASK		=	"Detect net mask";
        public const int ATID_MACROCONFIG		=	36;
        public const string ATSZ_MACROCONFIG	=	"Get configuration macros";
        public const int ATID_MORELATIONS			=	37;
        public const string ATSZ_MORELATIONS		=	"Scan Managed Object Relations";
        public const int ATID_WAITING			=	99;
        public const string ATSZ_WAITING		=	"Waiting to start";
        /// <summary>
        /// ATID_READY is 100, above every working phase 0 to 37 and the waiting state 99, with
        /// cancelled 101 and error 102 right after it. A test of id &gt;= ATID_READY therefore
        /// catches ready, cancelled and error, and also 200 and 201.
        /// </summary>
        public const int ATID_READY				=	100;
        public const string ATSZ_READY			=	"Done";
        public const int ATID_CANCELLED			=	101;
        public const string ATSZ_CANCELLED		=	"Cancelled";
        public const int ATID_ERROR				=	102;
        public const string ATSZ_ERROR			=	"Error";
        public const int ATID_PROFILE			=	200;
        public const string ATSZ_PROFILE		=	"Profile";
        public const int ATID_DEFAULT			=	201;
        public const string ATSZ_DEFAULT		=	"Default";

        // LOGDATA detail types
        public const int DET_NODISCOVERY						=	1;
        /// <summary>
        /// Detail codes below 100 (1 to 6 and 41) stand apart. From 200 up, each base code is a
        /// multiple of 100 whose hundreds value equals the ATID_ of the phase with the matching
        /// name. E.g. DET_ARP 600 / 100 = 6 = ATID_ARP, and DET_SAVETREES 2100 / 100 = 21 =
        /// ATID_SAVETREES. DET_PING 100 and DET_NEWNODE 101 sit in block 1, that of ATID_DETECTNEW.
        /// </summary>
        public const int DET_NOTOPOLOGY							=	2;
        public const int DET_EXCLUDEDNET						=	3;
        public const int DET_VIRTUALADDRESS						=	4;
        public const int DET_SPECIALADDRESS						=	5;
        public const int DET_ADDRESSOFOTHERSITE					=	6;
        public const int DET_VIRTUALADDRESSADDED				=	41;
        public const int DET_PING								=	100;
        public const int DET_NEWNODE							=	101;
        public const int DET_CLASS								=	200;
        public const int DET_IPADDRESSES						=	300;
        public const int DET_IPADDRESSADDED						=	301;
        public const int DET_IPADDRESSREMOVED					=	302;
        public const int DET_NETMASKCHANGED						=	303;
        public const int DET_HOSTNAMES							=	400;
        public const int DET_HOSTNAMEADDED						=	401;
        public const int DET_HOSTNAMEREMOVED					=	402;
        public const int DET_HOSTNAMECHANGED					=	403;
        public const int DET_MACADDRESSES						=	500;
        /// <summary>
        /// In most blocks, +1, +2 and +3 name added, removed and changed, e.g. DET_MACADDRESSES 500
        /// with 501, 502 and 503. The IP block uses 303 for a changed net mask instead.
        /// </summary>
        public const int DET_MACADDRESSADDED					=	501;
        public const int DET_MACADDRESSREMOVED					=	502;
        public const int DET_MACADDRESSCHANGED					=	503;
        /// <summary>
        /// ATM address changes take 551 to 553, inside the 500 block, so dividing by 100 groups
        /// them with the MAC codes. Likewise 650 to 653 fall in the 600 block with DET_ARP.
        /// </summary>
        public const int DET_ATMADDRESSADDED					=	551;
        public const int DET_ATMADDRESSREMOVED					=	552;
        public const int DET_ATMADDRESSCHANGED					=	553;
        public const int DET_ARP								=	600;
        public const int DET_NAMECHANGED						=	650;
        public const int DET_NODEMERGED							=	651;
        public const int DET_DUPLICATENODE						=	652;
        public const int DET_DUPLICATEADDRESS					=	653;
        public const int DET_TCPPORT							=	700;
        public const int DET_TCPPORTADDED						=	701;
        public const int DET_TCPPORTREMOVED						=	702;
        public const int DET_TCPPORTCHANGED						=	703;
        public const int DET_HTTP								=	800;
        public const int DET_HTTPADDED							=	801;
        public const int DET_HTTPREMOVED						=	802;
        public const int DET_HTTPCHANGED						=	803;
        public const int DET_SUBTYPE							=	900;
        public const int DET_SUBTYPEADDED						=	901;
        public const int DET_SUBTYPEREMOVED						=	902;
        public const int DET_SUBTYPECHANGED						=	903;
        public const int DET_SUBTYPEADDEDTOADDRESS				=	904;
        public const int DET_SUBTYPEREMOVEDFROMADDRESS			=	905;
        public const int DET_SETUUID							=	1000;
        public const int DET_GROUPS								=	1100;
        public const int DET_GROUPADDED							=	1101;
        public const int DET_GROUPREMOVED						=	1102;
        public const int DET_GROUPCHANGED						=	1103;
        public const int DET_INVENTORY							=	1200;
        public const int DET_INVENTORYADDED						=	1201;
        public const int DET_INVENTORYREMOVED					=	1202;
        public const int DET_INVENTORYCHANGED					=	1203;
        /// <summary>
        /// 1204 and 1205 extend the inventory block past its added, removed and changed codes.
        /// </summary>
        public const int DET_MACROCONFIGURATIONCHANGED			=	1204;
        public const int DET_MACROCONFIGURATIONERROR			=	1205;
        public const int DET_SAVENODES							=	1300;
        public const int DET_RESETTOPOLOGY						=	1400;
        public const int DET_RELATIONS							=	1500;
        /// <summary>
        /// 1510 and 1511 sit in the relations block, and DET_TREENODEADDED 1701 in the external
        /// relation block.
        /// </summary>
        public const int DET_SUBTYPERELATIONADDED				=	1510;
        public const int DET_SUBTYPERELATIONREMOVED				=	1511;
        public const int DET_INTERNALRELATION					=	1600;
        public const int DET_EXTERNALRELATION					=	1700;
        public const int DET_TREENODEADDED						=	1701;
        public const int DET_SORTRELATION						=	1800;
        public const int DET_SAVETOPOLOGY						=	1900;
        public const int DET_CREATETREES						=	2000;
        public const int DET_SAVETREES							=	2100;

        /// <summary>
        /// Event groups run 1 to 7, each DEG_ number followed by its DEGSZ_ text. DEG_UNKNOWN is
        /// the highest value, 7, not 0.
        /// </summary>
        public const int DEG_NODE		=	1;
        public const string DEGSZ_NODE		=	"Node basic events";
        public const int DEG_ADDRESS		=	2;
        public const string DEGSZ_ADDRESS	=	"Address events";
        public const int DEG_SUBTYPE		=	3;
        public const string DEGSZ_SUBTYPE		=	"Managed Object events";
        public const int DEG_EXTENDED		=	4;
        public const string DEGSZ_EXTENDED		=	"Node extended events";
        public const int DEG_INVENTORY		=	5;
        public const string DEGSZ_INVENTORY		=	"Inventory events";
        public const int DEG_TOPOLOGY		=	6;
        public const string DEGSZ_TOPOLOGY		=	"Topology events";
        public const int DEG_UNKNOWN		=	7;
        public const string DEGSZ_UNKNOWN		=	"Unknown event group";

        // TOPOLOGY OBJECT TYPES
        public const int NT_NET			=	1;
        /// <summary>
        /// These topology object types share the NT_ prefix with the node type bit flags under
        /// APPLICATIONS and overlap them: NT_NET equals NT_ROUTER (1) and NT_SEQUENCE equals
        /// NT_SWITCH (2). NT_NODE (3) is not a single bit, so testing it with bitwise AND against
        /// the flags reads as router plus switch.
        /// </summary>
        public const int NT_SEQUENCE	=	2;
        public const int NT_NODE		=	3;
        public const int NT_GROUP		=	4;
        public const int NT_DOMAIN		=	5;
        public const int NT_CLASS		=	6;

        // CLSASSINFO
        public const int CNT_DHCP    =  1;
        public const int CNT_DNS     =  2;
        public const int CNT_EXCLUDE =  3;
        /// <summary>
        /// The CNT_ values form two sets that reuse numbers: DHCP, DNS and EXCLUDE take 1 to 3,
        /// then VIRTUAL and SPECIAL take 1 and 2 again. So CNT_DHCP equals CNT_VIRTUAL and CNT_DNS
        /// equals CNT_SPECIAL.
        /// </summary>
        public const int CNT_VIRTUAL =  1;
        public const int CNT_SPECIAL =  2;

        #endregion

        #region NETWORK RELATIONS

        // RELATIONS
        public const int	REL_DEVICEVLAN		= 1;
        /// <summary>
        /// Each REL_ number is followed by its RD_ text. Numbers are banded by source: device 1 to
        /// 4, port 10 to 14, interface 30 to 33, VLAN 40 to 44 and trunk 50 to 54. WLAN and tunnel
        /// entries, including those from device and VLAN, take the later run 55 to 66.
        /// </summary>
        public const string	RD_DEVICEVLAN		= "Device to VLAN";
        public const int	REL_DEVICEPORT		= 2;
        public const string RD_DEVICEPORT		= "Device to Port";
        public const int	REL_DEVICEINT		= 3;
        public const string	RD_DEVICEINT		= "Device to Interface";
        public const int	REL_DEVICETRUNK		= 4;
        public const string	RD_DEVICETRUNK		= "Device to Trunk";
        public const int	REL_PORTMAC			= 10;
        public const string	RD_PORTMAC			= "Port to MAC address";
        public const int	REL_PORTIP			= 11;
        public const string	RD_PORTIP			= "Port to IP address";
        public const int	REL_PORTATM			= 12;
        public const string	RD_PORTATM			= "Port to ATM address";
        public const int	REL_PORTPORT		= 13;
        public const string	RD_PORTPORT			= "Port to Port";
        public const int	REL_PORTINT			= 14;
        public const string	RD_PORTINT			= "Port to Interface";
        public const int	REL_INTMAC			= 30;
        public const string	RD_INTMAC			= "Interface to MAC address";
        public const int	REL_INTIP			= 31;
        public const string	RD_INTIP			= "Interface to IP address";
        public const int	REL_INTATM			= 32;
        public const string	RD_INTATM			= "Interface to ATM address";
        public const int	REL_INTINT			= 33;
        public const string	RD_INTINT			= "Interface to Interface";
        public const int	REL_VLANINT			= 40;
        public const string	RD_VLANINT			= "VLAN to Interface";
        public const int	REL_VLANPORT		= 41;
        public const string	RD_VLANPORT			= "VLAN to Port";
        public const int	REL_VLANIP			= 42;
        public const string	RD_VLANIP			= "VLAN to IP address";
        public const int	REL_VLANMAC			= 43;
        public const string	RD_VLANMAC			= "VLAN to MAC address";
        public const int	REL_VLANTRUNK		= 44;
        public const string	RD_VLANTRUNK		= "VLAN to Trunk";
        public const int	REL_TRUNKPORT		= 50;
        public const string	RD_TRUNKPORT		= "Trunk to Port";
        public const int	REL_TRUNKIP			= 51;
        public const string	RD_TRUNKIP			= "Trunk to IP address";
        public const int	REL_TRUNKMAC		= 52;
        public const string	RD_TRUNKMAC			= "Trunk to MAC address";
        public const int	REL_TRUNKATM		= 53;
        public const string	RD_TRUNKATM			= "Trunk to ATM address";
        public const int	REL_TRUNKINT		= 54;
        public const string	RD_TRUNKINT			= "Trunk to Interface";
        public const int	REL_DEVICEWLAN		= 55;
        public const string	RD_DEVICEWLAN		= "Device to WLAN";
        public const int	REL_VLANWLAN		= 56;
        public const string	RD_VLANWLAN			= "VLAN to WLAN";
        public const int	REL_WLANIP			= 57;
        public const string	RD_WLANIP			= "WLAN to IP address";
        public const int	REL_WLANMAC			= 58;
        public const string	RD_WLANMAC			= "WLAN to MAC address";
        public const int	REL_WLANATM			= 59;
        public const string	RD_WLANATM			= "WLAN to ATM address";
        public const int	REL_WLANINT			= 60;
        public const string	RD_WLANINT			= "WLAN to Interface";
        /// <summary>
        /// Tunnel entries 61 to 66 repeat the WLAN layout 55 to 60 shifted by 6, e.g. REL_WLANMAC
        /// 58 and REL_TUNNELMAC 64.
        /// </summary>
        public const int	REL_DEVICETUNNEL	= 61;
        public const string	RD_DEVICETUNNEL		= "Device to Tunnel";
        public const int	REL_VLANTUNNEL		= 62;
        public const string	RD_VLANTUNNEL		= "VLAN to Tunnel";
        public const int	REL_TUNNELIP		= 63;
        public const string	RD_TUNNELIP			= "Tunnel to IP address";
        public const int	REL_TUNNELMAC       = 64;
        public const string	RD_TUNNELMAC        = "Tunnel to MAC address";
        public const int	REL_TUNNELATM		= 65;
        public const string	RD_TUNNELATM        = "Tunnel to ATM address";
        public const int	REL_TUNNELINT       = 66;
        public const string	RD_TUNNELINT        = "Tunnel to Interface";

        #endregion

        #region DATASOURCE CONTROL

        //    Data point type
        public const int	DPT_CONTROLLEFT			=	1;
        /// <summary>
        /// Data point types come in bands: 1 to 6 for control geometry and page state, 101 to 121
        /// for the scan list, 201 to 221 for the profile list, then 300 and 400. In both list bands
        /// the widths start at x01, while the sort column and direction sit at x20 and x21, e.g.
        /// DPT_SCANSORTCOL 120 and DPT_PROFSORTCOL 220.
        /// </summary>
        public const int	DPT_CONTROLTOP			=	2;
        public const int	DPT_CONTROLWIDTH		=	3;
        public const int	DPT_CONTROLHEIGHT		=	4;
        public const int	DPT_PAGECONTROLWIDTH	=	5;
        public const int	DPT_ACTIVEPAGEINDEX		=	6;
        public const int	DPT_SCANDESCRWIDTH		=	101;
        public const int	DPT_SCANSTATUSWIDTH		=	102;
        public const int	DPT_SCANCREATORWIDTH	=	103;
        public const int	DPT_SCANSTARTWIDTH		=	104;
        public const int	DPT_SCANENDWIDTH		=	105;
        public const int	DPT_SCANNODESLEFTWIDTH	=	106;
        public const int	DPT_SCANOPENREQWIDTH	=	107;
        public const int	DPT_SCANSORTCOL			=	120;
        public const int	DPT_SCANSORTASC			=	121;
        public const int	DPT_PROFAUTOMATICWIDTH	=	201;
        public const int	DPT_PROFDESCRWIDTH		=	202;
        public const int	DPT_PROFCREATORWIDTH	=	203;
        public const int	DPT_PROFSORTCOL			=	220;
        public const int	DPT_PROFSORTASC			=	221;
        public const int	DPT_LASTRELATIONNODE	=	300;
        public const int	DPT_LASTDETAILNODE		=	400;

        #endregion

        #region DISCOVERY CONFIG

        /// <summary>
        /// The two discovery config types are 1 and 2, with no 0 member.
        /// </summary>
        public const int DCT_DISCOVERY          =   1;
        public const int DCT_USER               =   2;

        #endregion

        #region TREE WEIGHT VALUE

        /// <summary>
        /// Tree weights rise from WV_ENDNODE (-1) through WV_DEFAULT (0) and WV_SWITCH (1) to
        /// WV_ROUTER (1000000), so ordering by weight puts routers above switches and end nodes
        /// below the default.
        /// </summary>
        public const int WV_ENDNODE        	=	-1;
        public const int WV_DEFAULT        	=   0;
        public const int WV_SWITCH         	=   1;
        public const int WV_ROUTER         	=   1000000;

        #endregion

        #region TOPOLOGY TYPES

        public const int TT_PHYSICAL		=	0;
        public const int TT_LOGICAL			=	1;

        #endregion

        #region SEQUENCE RELATIONSHIP STATES

        /// <summary>
        /// Sequence relationship states take 0 to 2, with SRS_IGNORE at 0, the value of an
        /// unassigned int.
        /// </summary>
        public const int SRS_IGNORE			=	0;
        public const int SRS_MANUAL			=	1;
        public const int SRS_DETECTED		=	2;

        #endregion
        #region INVENTORY

        // Server dependent values
        public const int CINEMA_SERVER_INTERFACE_VER = 601;

        // INVENTORY AGENT
        public const int INV_TYPE_INVSRV     = 0;
        /// <summary>
        /// Inventory agent types use 0 and 2; 1 has no name here.
        /// </summary>
        public const int INV_TYPE_AGENT      = 2;

        /// <summary>
        /// The inactive/active numbers 0 and 1 match MST_INACTIVE and MST_ACTIVE under SERVER.
        /// </summary>
        public const int INV_STATUS_INACTIVE = 0;
        public const int INV_STATUS_ACTIVE   = 1;

        // Inventory discovery strings
        public const int IDS_UNKNOWN   = 0;
        public const int IDS_AGENT     = 1;
        public const int IDS_DISCOVERY = -2;
        public const int IDS_DC        = 2;
        public const int IDS_SNMP      = 3;
        public const int IDS_MANUAL    = 4;

        // Asset management Object Protocol identifier
        public const int OT_ASSET_NA      = 0;
        /// <summary>
        /// Asset object protocol IDs run 0 to 3, with OT_ASSET_NA at 0.
        /// </summary>
        public const int OT_ASSET_NODE    = 1;
        public const int OT_ASSET_SUBTYPE = 2;
        public const int OT_ASSET_SW_INST = 3;

        // Trap source type
        public const int TST_TRAP    = 0;
        public const int TST_SYSLOG  = 1;
        public const int TST_AGENT   = 2;

        // Trap Generating Method (For adding agent configuration)
        public const int TCM_NONE    =  0;
        /// <summary>
        /// The trap generating methods take 0 to 2, with TCM_NONE at 0.
        /// </summary>
        public const int TCM_TIME    =  1;
        public const int TCM_COUNT   =  2;

        #endregion

        #region PROPERTY

        /// <summary>
        /// As an ID it lies far above the highest numbered property (107), so it cannot collide
        /// with them. As a mask it keeps every bit but the sign bit, so ANDing it with a
        /// non-negative int returns the value unchanged.
        /// </summary>
        public const int PROP_AVAILMAIN            = 0x7fffffff;	/* (Availability mask) 2147483647 */

        #endregion

        #region USER

        // User table (user privilege)
        public const int UTP_NETMAN		    = 2;
        /// <summary>
        /// Privilege values are bits 1 to 5 (2 to 32), so several can be held in one int. UTP_MASK
        /// 0x3e is their sum, 2+4+8+16+32 = 62, and ANDing with it drops bit 0 and every bit above
        /// bit 5, e.g. 0x43 &amp; 0x3e = 0x02, leaving only UTP_NETMAN.
        /// </summary>
        public const int UTP_HELPDESK		= 4;
        public const int UTP_SYSMP			= 8;
        public const int UTP_KBASE			= 16;
        public const int UTP_ASSETMGMT		= 32;
        public const int UTP_MASK	    	= 0x3e;

        // User table (user level)
        public const int ULV_ADMIN			= 0;
        /// <summary>
        /// User levels are spaced 0, 5, 9 and 255, with the numbers between them unnamed. ULV_NONE
        /// at 255 is the largest value a byte holds.
        /// </summary>
        public const int ULV_USER			= 5;
        public const int ULV_OPERATOR		= 9;
        public const int ULV_NONE			= 255;

        #endregion
    }
}
