/*
 * Defines XmlSerializer types for an invoice XML document: a root with a header and an invoice,
 * plus leaf types that each pair a byte tipointroduccion attribute with their text as Value. Every
 * property is a plain get/set over a private field, so reading a property creates nothing. A
 * caller building the XML must assign CABECERA, FACTURA and each leaf object before serializing,
 * or XmlSerializer leaves out the elements whose properties are null. Leaf values are strings,
 * written and read exactly as assigned, with no number or date parsing.
 */
using System;
using System.ComponentModel;
using System.Xml.Serialization;

namespace CalteNix.DigifactinModels
{
    /// <summary>
    /// Root of the invoice XML that the program imports: the header (receiver, dates, period) and
    /// the invoice (issuer, number, date, total, VAT and detail lines).
    /// </summary>
    [System.SerializableAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlRootAttribute(Namespace = "", IsNullable = false)]
    public class XMLFACTURA
    {

        /// <summary>
        /// Null until assigned; while null, no header element is written.
        /// </summary>
        private XMLFACTURACABECERA cABECERAField;

        /// <summary>
        /// Null until assigned; while null, no invoice element is written.
        /// </summary>
        private XMLFACTURAFACTURA fACTURAField;

        /// <remarks/>
        public XMLFACTURACABECERA CABECERA
        {
            get
            {
                return this.cABECERAField;
            }
            set
            {
                this.cABECERAField = value;
            }
        }

        /// <remarks/>
        public XMLFACTURAFACTURA FACTURA
        {
            get
            {
                return this.fACTURAField;
            }
            set
            {
                this.fACTURAField = value;
            }
        }
    }

    /// <summary>
    /// Accounting period as year-month text, e.g. "2024-3".
    /// </summary>
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true)]
    [System.SerializableAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class XMLFACTURACABECERAPERIODO
    {

        /// <summary>
        /// A byte attribute is always written, as "0" when never set. An attribute value outside 0
        /// to 255, or one that is not a number, makes deserialization fail.
        /// </summary>
        private byte tipointroduccionField;

        /// <summary>
        /// XmlText maps this to the text between the element's tags, so the period string is
        /// written exactly as set.
        /// </summary>
        private string valueField;

        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public byte tipointroduccion
        {
            get
            {
                return this.tipointroduccionField;
            }
            set
            {
                this.tipointroduccionField = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlTextAttribute()]
        public string Value
        {
            get
            {
                return this.valueField;
            }
            set
            {
                this.valueField = value;
            }
        }
    }

    /// <summary>
    /// Invoice number as read; tipointroduccion says how it was entered.
    /// </summary>
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true)]
    [System.SerializableAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class XMLFACTURAFACTURANUMEROFACTURA
    {

        private byte tipointroduccionField;

        /// <summary>
        /// A string, so the number keeps any leading zeros, letters or separators it had.
        /// </summary>
        private string valueField;

        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public byte tipointroduccion
        {
            get
            {
                return this.tipointroduccionField;
            }
            set
            {
                this.tipointroduccionField = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlTextAttribute()]
        public string Value
        {
            get
            {
                return this.valueField;
            }
            set
            {
                this.valueField = value;
            }
        }
    }

    /// <summary>
    /// Invoice total as the text the service gave.
    /// </summary>
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true)]
    [System.SerializableAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class XMLFACTURAFACTURATOTAL
    {

        private byte tipointroduccionField;

        /// <summary>
        /// No decimal format is imposed, so text such as "1.234,56" or "1234.56" is kept exactly as
        /// given.
        /// </summary>
        private string valueField;

        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public byte tipointroduccion
        {
            get
            {
                return this.tipointroduccionField;
            }
            set
            {
                this.tipointroduccionField = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlTextAttribute()]
        public string Value
        {
            get
            {
                return this.valueField;
            }
            set
            {
                this.valueField = value;
            }
        }
    }

    /// <summary>
    /// Taxable base of one VAT entry, as text.
    /// </summary>
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true)]
    [System.SerializableAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class XMLFACTURAFACTURAREGISTROIVABASEIMPONIBLE
    {

        /// <summary>
        /// Its attribute follows the same 0 to 255 byte rule as the other leaf types.
        /// </summary>
        private byte tipointroduccionField;

        /// <summary>
        /// Text as given; nothing here checks it against the VAT amount or the invoice total.
        /// </summary>
        private string valueField;

        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public byte tipointroduccion
        {
            get
            {
                return this.tipointroduccionField;
            }
            set
            {
                this.tipointroduccionField = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlTextAttribute()]
        public string Value
        {
            get
            {
                return this.valueField;
            }
            set
            {
                this.valueField = value;
            }
        }
    }

    /// <summary>
    /// VAT amount of one VAT entry, as text.
    /// </summary>
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true)]
    [System.SerializableAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class XMLFACTURAFACTURAREGISTROIVAIMPORTEIVA
    {

        private byte tipointroduccionField;

        /// <summary>
        /// Kept as text, so no rounding or conversion happens on import or export.
        /// </summary>
        private string valueField;

        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public byte tipointroduccion
        {
            get
            {
                return this.tipointroduccionField;
            }
            set
            {
                this.tipointroduccionField = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlTextAttribute()]
        public string Value
        {
            get
            {
                return this.valueField;
            }
            set
            {
                this.valueField = value;
            }
        }
    }
}
