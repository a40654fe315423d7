/*
 * Option code tables: NIM holds plain values 0 to 3, while SCP and SOSP hold bit flags.
 */
namespace CINEMA
{
  public class NIM
  {
    public const int ASYNC = 0;
    public const int SYNC = 1;
    public const int NOINIT = 2;
    public const int INITONLY = 3;
  }
  public class SCP
  {
    public const int NONE = 0;
    public const int IDENTITY_INSERT = 2;
    public const int NO_RETURN_UPDATE = 4;
    public const int CALL_ASYNC = 8;
  }
  public class SOSP
  {
    public const int NONE = 0;
    public const int ADD = 1;
    public const int SET = 2;
    public const int DEL = 4;
    /// <summary>
    /// ALL is 7, which is ADD | SET | DEL. The RET flags are those values shifted left eight bits,
    /// so RETALL is 1792, or 256 + 512 + 1024.
    /// </summary>
    public const int ALL = 7;
    public const int RETADD = 256;
    public const int RETSET = 512;
    public const int RETDEL = 1024;
    public const int RETALL = 1792;
  }
}
