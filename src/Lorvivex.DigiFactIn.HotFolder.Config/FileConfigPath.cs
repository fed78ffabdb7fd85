using System;

namespace Lorvivex.DigiFactIn.HotFolder.Config
{
    /// <summary>
    /// Builds paths under the machine-wide application data folder; every configuration file is
    /// named prefix + hot folder name + ".xml".
    /// </summary>
    public class FileConfigPath
    {

        private const string C_RutaConfiguracion = @"Lorvivex\DigiFactIn.HotFolder";
        /// <summary>
        /// Public and mutable, so changing it on an instance changes both the names written and the
        /// pattern used when listing.
        /// </summary>
        public string C_ArchivoConfiguracionHotFolder;
        private string _sRutaConfiguracion;

        public FileConfigPath()
        {
            this.C_ArchivoConfiguracionHotFolder = "HotFolder_";
            _sRutaConfiguracion = "";
        }


        /// <summary>
        ///     Calcula la carpeta del servidor donde se guarda la informacion de configuracion del HotFolder. y si no existe la crea
        /// </summary>
        /// <returns>
        ///     Devuelve la ruta de la carpeta
        /// </returns>
        public string RutaConfiguracionAppdata()
        {
            string RutaConfiguracionFila;
            // The folder is worked out and created only once per instance and reused afterwards.
            if ((!string.IsNullOrEmpty(_sRutaConfiguracion)))
            {
                RutaConfiguracionFila = _sRutaConfiguracion;
            }
            else
            {
                // Cacular la ruta a nivel de servidor ProgramData
                string StrRutaConfiguracion = "";
                // CommonApplicationData is shared by all users of the machine, so a service and a
                // user tool see the same files.
                StrRutaConfiguracion =                     System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), C_RutaConfiguracion);

                // Crear la ruta si no existe
                if ((!System.IO.Directory.Exists(StrRutaConfiguracion)))
                {
                    // Creating the folder here means listing never fails just because nothing has
                    // been saved yet.
                    System.IO.Directory.CreateDirectory(StrRutaConfiguracion);
                }
                _sRutaConfiguracion = StrRutaConfiguracion;
                RutaConfiguracionFila = StrRutaConfiguracion;
            }
            return RutaConfiguracionFila;
        }

        public string RutaArchivoConfiguracion(string NomArchivoConfiguracion)
        {
            // Example: name "Scan1" gives ...\Lorvivex\DigiFactIn.HotFolder\HotFolder_Scan1.xml;
            // an empty name gives HotFolder_.xml.
            return                 System.IO.Path.Combine(RutaConfiguracionAppdata(), C_ArchivoConfiguracionHotFolder + NomArchivoConfiguracion + ".xml");
        }
    }
}
