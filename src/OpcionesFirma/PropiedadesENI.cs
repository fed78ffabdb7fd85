/*
 * Holds a flag and two strings as read-write properties over private fields, with no validation or
 * conversion.
 */
namespace OpcionesFirma
{
    public class PropiedadesENI
    {
        private bool _ENI;
        private string _Organo;
        private string _TipoDocumental;

        /// <summary>
        /// A new instance starts with ENI false and Organo and TipoDocumental null until a caller
        /// sets them.
        /// </summary>
        public PropiedadesENI() { }

        #region "Propiedades"
        public bool ENI
        {
            get { return _ENI; }
            set { _ENI = value; }
        }

        public string Organo
        {
            get { return _Organo; }
            set { _Organo = value; }
        }

        public string TipoDocumental
        {
            get { return _TipoDocumental; }
            set { _TipoDocumental = value; }
        }
        #endregion
    }
}
