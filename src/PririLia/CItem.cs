/*
 * Holds a display text paired with an arbitrary value and exposes both to COM through the _CItem
 * interface, so a list can show Texto through ToString while callers read Valor.
 */
using System;
using System.Runtime.InteropServices;
using ComClassAttribute = Microsoft.VisualBasic.ComClassAttribute;

namespace PririLia
{
    [Guid(CItem.ClassId)]
    [ClassInterface(ClassInterfaceType.None)]
    [ComClass(CItem.ClassId, CItem.InterfaceId, CItem.EventsId)]
    public class CItem : CItem._CItem
    {
        #region COM GUIDs
        /// <summary>
        /// These GUIDs feed the ComClass attribute, and changing any of them gives the class a new
        /// COM identity.
        /// </summary>
        public const string ClassId = "57B10089-736F-4360-B46E-00842906EACA";
        public const string InterfaceId = "874A96B1-8AAF-4e50-910C-2F3682ED74FE";
        public const string EventsId = "CA134F19-34C5-477c-BA26-82DD4C5CEF84";
        #endregion

        private string m_Texto;
        private object m_Valor;

        public string Texto { get => m_Texto; set => m_Texto = value; }
        public object Valor { get => m_Valor; set => m_Valor = value; }

        /// <summary>
        /// COM creates instances through this parameterless constructor. Texto starts as an empty
        /// string, so ToString never returns null here.
        /// </summary>
        public CItem()
        {
            m_Texto = "";
        }

        public CItem(string Texto, object Valor)
        {
            m_Texto = "";

            // If the caller passes null, Texto ends up null and so does ToString.
            m_Texto = Texto;
            m_Valor = Valor;
        }

        public override string ToString()
        {
            return Texto;
        }

        [Guid(InterfaceId)]
        [ComVisible(true)]
        public interface _CItem
        {
            [DispId(1)]
            string Texto
            {
                [DispId(1)]
                get;
                [DispId(1)]
                set;
            }

            [DispId(2)]
            object Valor
            {
                [DispId(2)]
                get;
                [DispId(2)]
                set;
            }

            /// <summary>
            /// Dispatch id 3 binds COM calls to the overridden ToString, which returns Texto.
            /// </summary>
            [DispId(3)]
            string ToString();
        }
    }
}
