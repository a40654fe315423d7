/*
 * Groups integer property identifiers into classes by the kind of value they address: integer,
 * string, boolean and binary. Numbering restarts at 1 in each class, so an identifier has meaning
 * only together with its class. For example, the number 1 names PROP_AVAILTHRESH, PROP_EASYWEB,
 * PROP_NETFLOWLICEXCEEDED and PROP_TRAPSRVCC_ARG in the four classes.
 */
namespace CINEMA
{
  public class GlobalIntId
  {
    public const int PROP_AVAILTHRESH = 1;
    public const int PROP_TOPTREEEXPORT = 2;
    public const int PROP_INVEXPORT = 3;
    public const int PROP_REDUNDANCEEXPORT = 4;
    public const int PROP_IMPORTDATADAYS = 5;
    public const int PROP_EXPORTALLEVENTS = 6;
    public const int PROP_MSCONNECTORLICENCES = 7;
    public const int PROP_MSLICENCETYPE = 8;
    /// <summary>
    /// The sequence skips 9 and jumps from 8 to 10.
    /// </summary>
    public const int PROP_MSACTIVESERVER = 10;
    public const int PROP_AVAILTHRESH_GREEN = 11;
    public const int PROP_AVAILTHRESH_YELLOW = 12;
    public const int PROP_AVAILTHRESH_RED = 13;
    /// <summary>
    /// The TRAPSRVCC ids are spread across classes: integers 14 to 16 here, host and device among
    /// the strings, active among the booleans, and the argument among the binaries.
    /// </summary>
    public const int PROP_TRAPSRVCC_ARGVERSION = 14;
    public const int PROP_TRAPSRVCC_ARGCOUNT = 15;
    public const int PROP_TRAPSRVCC_ARGSIZE = 16;
    public const int PROP_MASTER_PROFILE_REF = 17;
    public const int PROP_POLLSPPEED = 18;
    public const int PROP_MAXPOLL_SNMP = 19;
    public const int PROP_MAXPOLL_PING = 20;
    public const int PROP_MAXPOLL_TCP = 21;
    public const int PROP_MAXPOLL_HTTP = 22;
    public const int PROP_MAXPOLL_WINNET = 23;
  }
  /// <summary>
  /// String property ids run consecutively from 1 to 6.
  /// </summary>
  public class GlobalStringId
  {
    public const int PROP_EASYWEB = 1;
    public const int PROP_INVENTORYWEB = 2;
    public const int PROP_INVENTORYPATH = 3;
    public const int PROP_INVENTORYPARAM = 4;
    public const int PROP_TRAPSRVCC_HOST = 5;
    public const int PROP_TRAPSRVCC_DEVICE = 6;
  }
  public class GlobalBoolId
  {
    public const int PROP_NETFLOWLICEXCEEDED = 1;
    public const int PROP_TRAPSRVCC_ACTIVE = 2;
    public const int PROP_POLLDISABLE = 3;
    public const int PROP_DBS_MOVE_ERMTREE24 = 4;
    public const int PROP_POLLDISABLE_RS_AS_RUNNING = 5;
    public const int PROP_POLLDISABLE_RS_BS_RUNNING = 6;
    public const int PROP_POLLDISABLE_RS_RESTORE = 7;
    public const int PROP_POLLDISABLE_RS_BACKUP = 8;
  }
  /// <summary>
  /// Holds a single binary property id.
  /// </summary>
  public class GlobalBinId
  {
    public const int PROP_TRAPSRVCC_ARG = 1;
  }
}
