/*
 * Defines the license kinds as fixed numbers with a fixed COM GUID; odd values 1, 3 and 5 are demo
 * kinds and even values 2, 4 and 6 are final kinds.
 */
using System.Runtime.InteropServices;


namespace Lorvivex.LicenseManagementSystem.ZaldaRen.Interfaces
{
    [GuidAttribute("448408FB-773E-4330-8EA5-5243BE545B86")]
    public enum EnumlicenseType
    {
        None = 0,
        DemoCliente =1,
        FinalCliente=2,
        DemoDistribuidor=3,
        FinalDistribuidor=4,
        DemoIntegrador=5,
        FinalIntegrador=6,
        /// <summary>
        /// The names from here down are second names for the numbers above, so both spellings parse
        /// and compare as equal.
        /// </summary>
        NoDefined = None,
        Demo_Client = DemoCliente,
        Final_Client = FinalCliente,
        Demo_Distributor = DemoDistribuidor,
        Final_Distributor = FinalDistribuidor,
        Demo_Integrator = DemoIntegrador,
        Final_Integrator = FinalIntegrador
    }
}
