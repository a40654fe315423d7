/*
 * Integer option constants whose values are powers of two, so they combine as bit flags.
 */
namespace CINEMA
{
  public class DYNOBJ_TYPE
  {
    public const int NONE = 0;
    public const int TAKEOVER_TABLE = 1;
    public const int LEAVE_TABLE = 2;
    public const int TEMP_TABLE = 4;
    public const int NO_VERIFY = 8;
    public const int NEG_IDENTITY_INSERT = 16;
    public const int OBJECT_BUFFER = 32;
    /// <summary>
    /// ATTACH_TABLE is 3, the same as TAKEOVER_TABLE | LEAVE_TABLE (1 | 2).
    /// </summary>
    public const int ATTACH_TABLE = 3;
  }
}
