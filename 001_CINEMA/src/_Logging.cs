/*
 * Integer code tables for events and logging: source system ids, event statuses, lock states,
 * severity levels, log priorities, log statuses, priority object types and mail action types. Each
 * class holds only public const int fields and no behavior, so callers compare raw integers.
 */
namespace CINEMA
{
  public class EventSystemId
  {
    /// <summary>
    /// System ids are sparse and not declared in numeric order. For example, TRAP is 16 but follows
    /// HREQUEST at 44, so sort by value rather than by position.
    /// </summary>
    public const int EV_SYSTEM_COMMUNICATION_SERVER = 0;
    public const int EV_SYSTEM_NETWORKMANAGER = 1;
    public const int EV_SYSTEM_DISCOVERY = 10;
    public const int EV_SYSTEM_TOPMAN = 12;
    public const int EV_SYSTEM_DBSERVER = 17;
    public const int EV_SYSTEM_HREQUEST = 44;
    public const int EV_SYSTEM_TRAP = 16;
    public const int EV_SYSTEM_EVENT = 58;
    public const int EV_SYSTEM_SCHEDULE = 50;
    public const int EV_SYSTEM_MULTISITE = 51;
    public const int EV_SYSTEM_POLL = 57;
    public const int EV_SYSTEM_IDMAILDISP = 64;
    public const int EV_SYSTEM_NMMAILDISP = 65;
    public const int EV_SYSTEM_MMPAGERDISP = 66;
    public const int EV_SYSTEM_HDCALLDISP = 67;
    public const int EV_SYSTEM_CCRDISP = 68;
  }
  public class EventStatus
  {
    public const int EV_STATUS_NONE = 0;
    public const int EV_STATUS_CLOSED = 1;
    public const int EV_STATUS_OPEN = 2;
    public const int EV_STATUS_ASSIGNED = 3;
    public const int EV_STATUS_ACKNOWLEDGED = 4;
    public const int EV_STATUS_IGNORE = 5;
    public const int EV_STATUS_REOPENED = 6;
    public const int EV_STATUS_DELETED = 7;
    public const int EV_STATUS_LIMITED = 8;
  }
  public class EventLock
  {
    public const int EV_LOCK_NONE = 0;
    public const int EV_LOCK_LOCKED = 1;
  }
  public class Levels
  {
    /// <summary>
    /// Levels and EventLogPriority use the same 0 to 7 numbering name for name. For example,
    /// LEVEL3_MINOR and EV_PRIORITY_MINOR are both 3.
    /// </summary>
    public const int LEVEL0_NONE = 0;
    public const int LEVEL1_FATAL = 1;
    public const int LEVEL2_CRITICAL = 2;
    public const int LEVEL3_MINOR = 3;
    public const int LEVEL4_WARNING = 4;
    public const int LEVEL5_HARMLESS = 5;
    public const int LEVEL6_NORMAL = 6;
    public const int LEVEL7_INFORMATIONAL = 7;
  }
  public class EventLogPriority
  {
    public const int EV_PRIORITY_NONE = 0;
    public const int EV_PRIORITY_FATAL = 1;
    public const int EV_PRIORITY_CRITICAL = 2;
    public const int EV_PRIORITY_MINOR = 3;
    public const int EV_PRIORITY_WARNING = 4;
    public const int EV_PRIORITY_HARMLESS = 5;
    public const int EV_PRIORITY_NORMAL = 6;
    public const int EV_PRIORITY_INFORMATIONAL = 7;
    /// <summary>
    /// 255 lies outside the 0 to 7 range of the other priorities and is the largest value that fits
    /// in a byte.
    /// </summary>
    public const int EV_PRIORITY_FROMSOURCE = 255;
  }
  public class EventLogStatus
  {
    /// <summary>
    /// Here zero is FROM_EVENT rather than a none value as in the other tables.
    /// </summary>
    public const int EV_LOG_STATUS_FROM_EVENT = 0;
    public const int EV_LOG_STATUS_CLOSED = 1;
  }
  public class EventPriorityObjectType
  {
    public const int EV_PRIO_OT_NODE = 0;
    public const int EV_PRIO_OT_SUBTYPE = 1;
    public const int EV_PRIO_OT_HIERARCHIE = 2;
  }
  public class EventActionMailType
  {
    public const int EV_ACTMAIL_TYPE_FASTNET = 0;
    public const int EV_ACTMAIL_TYPE_INDY = 1;
  }
}
