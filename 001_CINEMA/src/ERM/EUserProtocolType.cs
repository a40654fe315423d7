/*
 * Plain integer codes for protocol kinds; zero stands for no protocol.
 */
namespace CINEMA.ERM
{
  public class EUserProtocolType
  {
    public const int PT_NONE = 0;
    public const int PT_SNMP = 1;
    public const int PT_TELNET = 2;
  }
}
