/*
 * Enumerates the vendor variants, numbered from zero in declaration order.
 */
namespace Insight
{
    public enum VendorOEM
    {
        PeldaNix_InSight = 0,
        Vendor_X_Loupe = 1,
        QUATEVO_Tech = 2
    }
}
