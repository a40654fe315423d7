/*
 * Declares only one constant, CF_NONE, whose value is zero.
 */
namespace CINEMA
{
  public class _SSCF_TYPE
  {
    public const int CF_NONE = 0;
  }
}
