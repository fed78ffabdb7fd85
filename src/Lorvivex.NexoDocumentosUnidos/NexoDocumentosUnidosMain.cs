using Lorvivex.Actualizar.LibreriaBase;
using System.Diagnostics;

namespace Lorvivex.NexoDocumentosUnidos
{
    public class NexoDocumentosUnidosMain : LibreriaBaseMain
    {

        public NexoDocumentosUnidosMain()
        {
        }

        /// <summary>
        /// Static so the id can be read without an instance; ProductID returns this same value,
        /// which keeps the two equal.
        /// </summary>
        public static string ProductIdShared
        {
            get
            {
                return "LorvivexNexoDocumentosUnidos";
            }
        }

        public override string Branch
        {
            get
            {
                return "1";
            }
        }

        /// <summary>
        /// Path del dierctorio en el servidor de los archivos a instalar
        /// </summary>
        /// <param name="updInfo"></param>
        /// <value></value>
        /// <returns></returns>
        [System.Runtime.CompilerServices.IndexerName("PathDirectorioServidor")]
        public override string this[UpdateInfo updInfo]
        {
            get
            {
                // An empty path is returned for every UpdateInfo.
                return string.Empty;
            }
        }

        /// <summary>
        /// Nombre del producto (Por ejemplo: 'Nexo Escan')
        /// </summary>
        /// <value></value>
        public override string ProductFriendlyName
        {
            get
            {
                return "Nexo Escan Documentos Unidos";
            }
        }

        /// <summary>
        /// ID del producto
        /// </summary>
        /// <value></value>
        public override string ProductID
        {
            get
            {
                return ProductIdShared;
            }
        }

        /// <summary>
        /// Si es un producto opcional o obligatorio
        /// </summary>
        /// <value></value>
        public override bool Requerido
        {
            get
            {
                return false;
            }
        }

        public override bool SoloDescargar
        {
            get
            {
                return false;
            }
        }

        /// <summary>
        /// Key bajo el cual Windows inscribe el instalador del producto
        /// En el registro bajo '/hkcu/software/microsoft/windows/currentversion/uninstall/[UninstallKey]
        /// </summary>
        /// <value></value>
        public override string UninstallKey
        {
            get
            {
                return "NexoEscanDocumentosunidos_is1";
            }
        }

        /// <summary>
        /// Preguntas si se puede ejecutar una actualización en este momento según las condiciones del sistema
        /// </summary>
        /// <returns></returns>
        public override bool CanInstallNow(ref string mensaje)
        {
            // GetProcessesByName matches the process name without the ".exe" extension, so these
            // are the image names of Word, Access and Outlook; a count of zero means none is
            // running.
            var winword = Process.GetProcessesByName("WINWORD").Length;
            var access = Process.GetProcessesByName("MSACCESS").Length;
            var outlook = Process.GetProcessesByName("OUTLOOK").Length;

            // The non-short-circuit '|' still evaluates every comparison, but all three counts are
            // already taken above, so the result is the same as with '||'.
            if (winword > 0 | access > 0 | outlook > 0)
            {
                // The message goes back through the ref parameter and is only set on refusal; the
                // base class decides what it holds otherwise.
                mensaje = "Para instalar o actualizar es necesario que la el proceso 'WINWORD.exe' o 'ACCESS.exe' o 'OUTLOOK.exe' no esté en ejecución";
                return false;
            }
            else
            {
                // Only when none of the three processes is running do the base class's own
                // conditions get a say, so both checks must pass before installing.
                return base.CanInstallNow(ref mensaje);
            }
        }
    }
}
