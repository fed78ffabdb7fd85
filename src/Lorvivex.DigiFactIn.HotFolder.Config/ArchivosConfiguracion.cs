/*
 * Holds one hot folder's name and the full path of its XML configuration file, both starting as
 * empty strings.
 */
using System.Xml.Serialization;

namespace Lorvivex.DigiFactIn.HotFolder.Config
{
    public class ArchivosConfiguracion
    {
        public string NombreHotFolder;
        public string RutaFileConfigHotFolder;

        public ArchivosConfiguracion()
        {
            this.NombreHotFolder = string.Empty;
            this.RutaFileConfigHotFolder = string.Empty;
        }
    }
}
