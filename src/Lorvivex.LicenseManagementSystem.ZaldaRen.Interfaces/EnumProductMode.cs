/*
 * Lists the product modes 0 to 5, with a fixed COM GUID.
 */
using System.Runtime.InteropServices;

namespace Lorvivex.LicenseManagementSystem.ZaldaRen.Interfaces
{
    [GuidAttribute("EB786ED6-48E6-4742-8FBA-9AEFA2884821")]
    public enum EnumProductMode
    {
        None = 0,
        Lite = 1,
        Standard = 2,
        Pro = 3,
        Full = 4,
        Ultimate =5,
        /// <summary>
        /// A second name for 0; the two compare as equal.
        /// </summary>
        NoDefined = None,
    }
}
