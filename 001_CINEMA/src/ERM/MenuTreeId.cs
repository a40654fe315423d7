/*
 * Integer identifiers for menu trees; the values are sparse, not consecutive.
 */
namespace CINEMA.ERM
{
  public class MenuTreeId
  {
    public const int MTI_HELPDESK = 1;
    public const int MTI_INVMAN = 3;
    public const int MTI_ASSETMGMT = 4;
    public const int MTI_SYSMP = 12;
  }
}
