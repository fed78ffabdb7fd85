/*
 * Holds one hot folder's settings, the monitored folder and its devices, and moves them to and
 * from an XML file in the shared configuration folder. The private path _RutaArchivo links the
 * steps: a constructor sets it, and ObtenerConfiguracion reads that file if it exists and copies
 * the deserialized values onto this instance. GuardarConfiguracion recomputes the path from
 * NombreHotFolder before writing. ValidarConfiguracion checks the loaded values in a fixed order
 * and reports the first problem as a Spanish message.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace Lorvivex.DigiFactIn.HotFolder.Config
{
    [Serializable()]
    public class HotFolderConfig : ICloneable
    {
        public string RutaCarpetaMonitorizar;
        public List<Dispositivo> Dispositivos;
        public Dispositivo DispositivoDefecto;
        public string NombreHotFolder;
        /// <summary>
        /// XmlSerializer writes only public fields and properties, so this path never reaches the
        /// file.
        /// </summary>
        private string _RutaArchivo;

        public HotFolderConfig()
        {
            this.RutaCarpetaMonitorizar = string.Empty;
            this.Dispositivos = new List<Dispositivo>();            
            this.DispositivoDefecto = new Dispositivo();
            this.NombreHotFolder = string.Empty;

            FileConfigPath rutaConfigFile = new FileConfigPath();
            // Building the default path also creates the ProgramData folder if it is missing; with
            // an empty name, the path ends in HotFolder_.xml.
            _RutaArchivo = rutaConfigFile.RutaArchivoConfiguracion(this.NombreHotFolder);
        }

        public HotFolderConfig(string RutaArchivoConfig)
        {
            this.RutaCarpetaMonitorizar = string.Empty;
            this.Dispositivos = new List<Dispositivo>();
            this.DispositivoDefecto = new Dispositivo();            
            this.NombreHotFolder = string.Empty;
            _RutaArchivo = RutaArchivoConfig;
        }

        #region IClonable

        internal object Clone()
        {
            // MemberwiseClone is shallow: the clone shares the same Dispositivos list and
            // DispositivoDefecto object with this instance.
            return this.MemberwiseClone();
        }

        object ICloneable.Clone()
        {
            return this.Clone();
        }
        #endregion IClonable

        #region Configuracion
        /// <summary>
        ///     Guarda la información de configuracion en un XML
        /// </summary>
        public void GuardarConfiguracion()
        {
            Utilidades.Serializer serializer = new Utilidades.Serializer();

            FileConfigPath rutaConfigFile = new FileConfigPath();
            // The target is rebuilt from NombreHotFolder, so a configuration loaded from another
            // path through the second constructor is saved as HotFolder_<name>.xml in the shared
            // folder, replacing any file already there.
            this._RutaArchivo = rutaConfigFile.RutaArchivoConfiguracion(this.NombreHotFolder);

            serializer.XMLSerialize<HotFolderConfig>(_RutaArchivo, this);
        }

        /// <summary>
        ///     Deserializar un XML para obtener la configuración de un HotFolder.
        /// </summary>
        private void DeserializarDesdeXML()
        {
            Utilidades.Serializer serializer = new Utilidades.Serializer();

            // XmlSerializer builds a separate instance through the parameterless constructor. Its
            // values are copied field by field because this object cannot be replaced in place,
            // and _RutaArchivo keeps its current value.
            HotFolderConfig ConfigDeserializada = serializer.XMLDeSerialize<HotFolderConfig>(_RutaArchivo);

            this.RutaCarpetaMonitorizar = ConfigDeserializada.RutaCarpetaMonitorizar;
            this.Dispositivos = ConfigDeserializada.Dispositivos;                        
            this.DispositivoDefecto = ConfigDeserializada.DispositivoDefecto;
            this.NombreHotFolder = ConfigDeserializada.NombreHotFolder;
        }

        /// <summary>
        ///     Cargar los datos de configuración en la clase
        /// </summary>
        public void ObtenerConfiguracion()
        {
            // Si no existe el fichero de configuración
            // la clase no se rellena con datos de configuración
            if ((System.IO.File.Exists(_RutaArchivo)))
            {
                DeserializarDesdeXML();
            }
            else
            {
                // Datos de configuración que se cargan en la clase
                this.RutaCarpetaMonitorizar = string.Empty;
                // DispositivoDefecto is not reset here, so it keeps whatever value it had before
                // the call.
                this.Dispositivos = new List<Dispositivo>();                
                this.NombreHotFolder = string.Empty;
            }
        }

        /// <summary>
        ///     Validar la configuración del Dispositivo
        /// </summary>
        /// <returns>
        ///     "Ok" si todo es correcto, o string con mensaje en caso de que falte
        ///     algún campo.
        /// </returns>
        public string ValidarConfiguracion()
        {
            string strReturn = "Ok";

            // Checks stop at the first failure: with an empty RutaCarpetaMonitorizar the result is
            // this message, even if every device field is also empty.
            if ((string.IsNullOrEmpty(RutaCarpetaMonitorizar)))
            {
                strReturn = "No se ha definido la carpeta a monitorizar.";
            }
            else if ((!System.IO.Directory.Exists(RutaCarpetaMonitorizar)))
            {
                strReturn = "No se tiene acceso a la carpeta a monitorizar: " + RutaCarpetaMonitorizar;
            }
            else if ((string.IsNullOrEmpty(DispositivoDefecto.MetadatoProductorPdf)))
            {
                strReturn = "Es necesario rellenar el campo Productor PDF. Campo Requerido";
            }
            else if ((string.IsNullOrEmpty(DispositivoDefecto.MetadatoAplicacionPdf)))
            {
                strReturn = "Es necesario rellenar el campo Aplicación PDF. Campo Requerido";
            }
            else
            {
                if ((!DispositivoDefecto.EstaCertificado && !DispositivoDefecto.EstaEncriptado))
                {
                    try
                    {
                        // A device whose application metadata starts with the configured prefix,
                        // ignoring case, needs neither a password nor a certificate. With the
                        // default setting Canon, "canon MF" passes because CANON MF starts with
                        // CANON.
                        if (!(DispositivoDefecto.MetadatoAplicacionPdf.ToUpper().StartsWith(My.MySettings.Default.MetadatoAplicacionCanonMF.ToUpper())))
                        {
                            strReturn = "Es necesario rellenar el campo Contraseña Encriptación o el campo Certificado.\rEs necesario que el PDF tenga contraseña o este firmado con un certificado del dispositivo.";
                            return strReturn;
                        }
                    }
                    catch (Exception ex)
                    {
                        // If reading the setting or comparing fails, the device is treated as
                        // lacking both and gets the same message.
                        strReturn = "Es necesario rellenar el campo Contraseña Encriptación o el campo Certificado.\rEs necesario que el PDF tenga contraseña o este firmado con un certificado del dispositivo.";
                        return strReturn;
                    }
                }
                // This is reached only when the password or certificate check passes or is
                // skipped, so a missing Windows user is reported last.
                if ((string.IsNullOrEmpty(DispositivoDefecto.UsuarioDispositivo)))
                {
                    strReturn = "Es necesario rellenar el campo Usuario Windows del dispositivo. Campo Requerido";
                }
            }
            return strReturn;
        }

        #endregion Metodos
    }
}
