/*
 * Gives callers one entry point for hot folder configuration. It can build and load a
 * HotFolderConfig, list the configuration files, derive a hot folder name and locate the
 * configuration folder. Each method creates its own helper object, so nothing is shared between
 * calls.
 */
using System.Collections.Generic;

namespace Lorvivex.DigiFactIn.HotFolder.Config
{
    public class FactoriaHotFolderConfig
    {
        public HotFolderConfig ObtenerConfiguracionDefecto()
        {
            // The parameterless constructor points at the file for an empty name, HotFolder_.xml;
            // if that file is absent, the result keeps empty values.
            HotFolderConfig Configuracion = new HotFolderConfig();
            Configuracion.ObtenerConfiguracion();
            return Configuracion;
        }

        public HotFolderConfig ObtenerConfiguracionArchivo(string RutaArchivoConfig)
        {
            HotFolderConfig Configuracion = new HotFolderConfig(RutaArchivoConfig);
            Configuracion.ObtenerConfiguracion();
            return Configuracion;
        }

        public List<ArchivosConfiguracion> ObtenerArchivosConfiguracion()
        {
            ArchivosConfiguracionHelper helper = new ArchivosConfiguracionHelper();
            helper.CargarArchivosConfiguracion();
            // Each call rescans the folder into a new list, so files added since the last call
            // appear.
            return helper.ListArchivosConfiguracion;
        }

        public string ObtenerNombreHotFolder(string RutaArchivoConfig)
        {
            ArchivosConfiguracionHelper helper = new ArchivosConfiguracionHelper();
            return helper.GetNombreHotFolder(RutaArchivoConfig);
        }

        public string ObtenerCarpetaConfig()
        {
            FileConfigPath helper = new FileConfigPath();
            return helper.RutaConfiguracionAppdata();            
        }
    }
}
