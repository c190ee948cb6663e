/*
 * Enumerates application identities, with Unknown first at zero, so a default value reads as
 * Unknown.
 */
namespace Raptor
{
  
    public enum ApplicationID
    {
        Unknown,
        SiteMasterVNA,
        SiteMasterCAA,
        FieldMasterCAA
    }
}
