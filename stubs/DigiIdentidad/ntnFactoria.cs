// Stand-in for the DigiIdentidad COM server (ProgId Lorvivex.DigiIdentidad.Core.ntnFactoria), an
// outside program that 013/019 reach by CreateObject. Only the members they call: its
// configuration, whose custom keys are kept in the registry under
// HKCU\Software\Lorvivex\DigiIdentidad\<section>, one string value per key ("" when missing).
using System.Runtime.InteropServices;
using Microsoft.Win32;

namespace Lorvivex.DigiIdentidad.Core
{
    [ComVisible(true), ProgId("Lorvivex.DigiIdentidad.Core.ntnFactoria")]
    public class ntnFactoria
    {
        public ntnConfiguracion CrearIConfiguracionCOM() => new ntnConfiguracion();
    }

    [ComVisible(true)]
    public class ntnConfiguracion
    {
        public const string RegistryPath = @"Software\Lorvivex\DigiIdentidad\";

        public string LeerClavePersonalizada(string seccion, string clave)
        {
            using (var key = Registry.CurrentUser.OpenSubKey(RegistryPath + seccion))
                return key?.GetValue(clave, "")?.ToString() ?? "";
        }
    }
}
