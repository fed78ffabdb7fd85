/*
 * Finds the hot folder configuration files in the shared ProgramData configuration folder and
 * turns each one into an ArchivosConfiguracion entry. CargarArchivosConfiguracion lists the
 * matching XML files and asks GetNombreHotFolder to derive each name from its file name. The
 * entries collect in ListArchivosConfiguracion, which the constructor starts as an empty list.
 */
using System;
using System.Collections.Generic;

namespace Lorvivex.DigiFactIn.HotFolder.Config
{
    internal class ArchivosConfiguracionHelper
    {
        private List<ArchivosConfiguracion> _ListArchivosConfiguracion;

        public ArchivosConfiguracionHelper()
        {
            this.ListArchivosConfiguracion = new List<ArchivosConfiguracion>();
        }

        public List<ArchivosConfiguracion> ListArchivosConfiguracion
        {
            get
            {
                return _ListArchivosConfiguracion;
            }
            set
            {
                _ListArchivosConfiguracion = value;
            }
        }

        public void CargarArchivosConfiguracion()
        {
            ArchivosConfiguracion ArchivoConf;
            FileConfigPath rutaConfigFile = new FileConfigPath();
            string RutaCarpetaConfig = rutaConfigFile.RutaConfiguracionAppdata();
            string StrArchivo = rutaConfigFile.C_ArchivoConfiguracionHotFolder + "*.xml";

            string[] MyArchivos = System.IO.Directory.GetFiles(RutaCarpetaConfig, StrArchivo);

            // Entries are appended and the list is never cleared, so calling this twice lists
            // every file twice; an empty folder leaves the list empty.
            foreach (string UnArchivo in MyArchivos)
            {
                ArchivoConf = new ArchivosConfiguracion();
                ArchivoConf.RutaFileConfigHotFolder = UnArchivo;
                ArchivoConf.NombreHotFolder = GetNombreHotFolder(UnArchivo);

                this.ListArchivosConfiguracion.Add(ArchivoConf);
            }
        }

        /// <summary>
        /// Strips the directory, the extension and every occurrence of the HotFolder_ prefix:
        /// ...\HotFolder_Scan1.xml gives Scan1.
        /// </summary>
        public string GetNombreHotFolder(string RutaArchivoConfiguracion)
        {
            FileConfigPath rutaConfigFile = new FileConfigPath();
            return (System.IO.Path.GetFileNameWithoutExtension(RutaArchivoConfiguracion).Replace(rutaConfigFile.C_ArchivoConfiguracionHotFolder, ""));
        }
    }
}
