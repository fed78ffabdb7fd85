/*
 * Defines the classes that XmlSerializer maps to and from the document's XML. Each public property
 * becomes a child element with the same name, except members marked XmlAttribute or XmlText, which
 * become attributes or the element's own text, and the one marked XmlIgnore. XMLFACTURACABECERA
 * holds the header values. XMLFACTURAFACTURA nests one object per structured child element, plus
 * two arrays written as repeated REGISTROIVA and LINEADETALLE elements. There is no shared state
 * or logic beyond the fields; the only hand-written conversion is XMLFACTURAFACTURAFECHA.Texto,
 * which turns the nullable date into text and back. Value-typed members are always written, while
 * null references are left out of the output.
 */
using System;
using System.ComponentModel;
using System.Xml.Serialization;

namespace CalteNix.DigifactinModels
{
    /// <summary>
    /// Header block of the invoice XML, serialized as an anonymous nested type of its parent
    /// element.
    /// </summary>
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true)]
    [System.SerializableAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class XMLFACTURACABECERA
    {

        /// <summary>
        /// A string, so a null RECEPTOR is left out when writing, and an empty element reads back
        /// as an empty string rather than null.
        /// </summary>
        private string rECEPTORField;

        /// <summary>
        /// A non-nullable DateTime, so the element is always written; when unset it defaults to
        /// DateTime.MinValue.
        /// </summary>
        private System.DateTime fECHA_DIGITALIZACIONField;

        /// <summary>
        /// Read as xs:dateTime text, so content that XmlConvert cannot parse as a date-time makes
        /// deserialization throw instead of leaving the default.
        /// </summary>
        private System.DateTime fECHA_REGISTROField;

        /// <summary>
        /// Held by reference: a null PERIODO omits the element, and reading XML without it leaves
        /// this null, so check it before reading its members.
        /// </summary>
        private XMLFACTURACABECERAPERIODO pERIODOField;

        /// <summary>
        /// Kept as text, so whatever the element contains is read back with no conversion or
        /// validation.
        /// </summary>
        private string vERIFICADAField;

        /// <remarks/>
        public string RECEPTOR
        {
            get
            {
                return this.rECEPTORField;
            }
            set
            {
                this.rECEPTORField = value;
            }
        }

        /// <remarks/>
        public System.DateTime FECHA_DIGITALIZACION
        {
            get
            {
                return this.fECHA_DIGITALIZACIONField;
            }
            set
            {
                this.fECHA_DIGITALIZACIONField = value;
            }
        }

        /// <remarks/>
        public System.DateTime FECHA_REGISTRO
        {
            get
            {
                return this.fECHA_REGISTROField;
            }
            set
            {
                // XmlSerializer writes DateTime values with their kind, so a UTC value ends in Z
                // and an unspecified one carries no zone suffix.
                this.fECHA_REGISTROField = value;
            }
        }

        /// <remarks/>
        public XMLFACTURACABECERAPERIODO PERIODO
        {
            get
            {
                return this.pERIODOField;
            }
            set
            {
                this.pERIODOField = value;
            }
        }

        /// <remarks/>
        public string VERIFICADA
        {
            get
            {
                return this.vERIFICADAField;
            }
            set
            {
                this.vERIFICADAField = value;
            }
        }
    }


    /// <remarks/>
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true)]
    [System.SerializableAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class XMLFACTURAFACTURA
    {

        /// <summary>
        /// Stored exactly as read; this class performs no encoding or decoding of its content.
        /// </summary>
        private string pDF_FIRMADOField;

        /// <summary>
        /// Stored as given; nothing here computes it or compares it with PDF_FIRMADO.
        /// </summary>
        private string sHA1_PDFField;

        /// <summary>
        /// A byte, so the reception order must lie within 0 to 255 or deserialization fails.
        /// </summary>
        private byte oRDEN_RECEPCIONField;

        /// <summary>
        /// Its element carries a tipointroduccion attribute next to a numeric text value.
        /// </summary>
        private XMLFACTURAFACTURANUMERO_REGISTRO_IVA nUMERO_REGISTRO_IVAField;

        /// <summary>
        /// A null emitter omits EMISOR entirely; when present, its two byte members are always
        /// written, as 0 if never set.
        /// </summary>
        private XMLFACTURAFACTURAEMISOR eMISORField;

        /// <summary>
        /// The date sits in its own object so that its element can carry a tipointroduccion
        /// attribute beside the date text.
        /// </summary>
        private XMLFACTURAFACTURAFECHA fECHAField;

        private XMLFACTURAFACTURANUMEROFACTURA nUMEROFACTURAField;

        private XMLFACTURAFACTURATOTAL tOTALField;

        private XMLFACTURAFACTURARETENCION rETENCIONField;

        /// <summary>
        /// XmlElement on the array writes each entry as a REGISTROIVA element directly under this
        /// element, with no wrapping list element; a null array writes none.
        /// </summary>
        private XMLFACTURAFACTURAREGISTROIVA[] rEGISTROIVAField;

        /// <summary>
        /// Same flat layout as REGISTROIVA: an array of two entries becomes two sibling
        /// LINEADETALLE elements, in array order.
        /// </summary>
        private XMLFACTURAFACTURALINEADETALLE[] lINEADETALLEField;

        /// <remarks/>
        public string PDF_FIRMADO
        {
            get
            {
                return this.pDF_FIRMADOField;
            }
            set
            {
                this.pDF_FIRMADOField = value;
            }
        }

        /// <remarks/>
        public string SHA1_PDF
        {
            get
            {
                return this.sHA1_PDFField;
            }
            set
            {
                this.sHA1_PDFField = value;
            }
        }

        /// <remarks/>
        public byte ORDEN_RECEPCION
        {
            get
            {
                return this.oRDEN_RECEPCIONField;
            }
            set
            {
                this.oRDEN_RECEPCIONField = value;
            }
        }

        /// <remarks/>
        public XMLFACTURAFACTURANUMERO_REGISTRO_IVA NUMERO_REGISTRO_IVA
        {
            get
            {
                return this.nUMERO_REGISTRO_IVAField;
            }
            set
            {
                this.nUMERO_REGISTRO_IVAField = value;
            }
        }

        /// <remarks/>
        public XMLFACTURAFACTURAEMISOR EMISOR
        {
            get
            {
                return this.eMISORField;
            }
            set
            {
                this.eMISORField = value;
            }
        }

        /// <remarks/>
        public XMLFACTURAFACTURAFECHA FECHA
        {
            get
            {
                return this.fECHAField;
            }
            set
            {
                this.fECHAField = value;
            }
        }

        /// <remarks/>
        public XMLFACTURAFACTURANUMEROFACTURA NUMEROFACTURA
        {
            get
            {
                return this.nUMEROFACTURAField;
            }
            set
            {
                this.nUMEROFACTURAField = value;
            }
        }

        /// <remarks/>
        public XMLFACTURAFACTURATOTAL TOTAL
        {
            get
            {
                return this.tOTALField;
            }
            set
            {
                this.tOTALField = value;
            }
        }

        /// <remarks/>
        public XMLFACTURAFACTURARETENCION RETENCION
        {
            get
            {
                return this.rETENCIONField;
            }
            set
            {
                this.rETENCIONField = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute("REGISTROIVA")]
        public XMLFACTURAFACTURAREGISTROIVA[] REGISTROIVA
        {
            get
            {
                return this.rEGISTROIVAField;
            }
            set
            {
                this.rEGISTROIVAField = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute("LINEADETALLE")]
        public XMLFACTURAFACTURALINEADETALLE[] LINEADETALLE
        {
            get
            {
                return this.lINEADETALLEField;
            }
            set
            {
                this.lINEADETALLEField = value;
            }
        }
    }

    /// <remarks/>
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true)]
    [System.SerializableAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class XMLFACTURAFACTURANUMERO_REGISTRO_IVA
    {

        /// <summary>
        /// Serialized as an XML attribute, while Value below becomes the element's text.
        /// </summary>
        private byte tipointroduccionField;

        /// <summary>
        /// The element text must be an unsigned integer without decimals or sign, or
        /// deserialization fails.
        /// </summary>
        private ulong valueField;

        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public byte tipointroduccion
        {
            get
            {
                return this.tipointroduccionField;
            }
            // As a byte attribute it is always written, so an object whose attribute was never set
            // still produces tipointroduccion="0".
            set
            {
                this.tipointroduccionField = value;
            }
        }

        /// <remarks/>
        [System.Xml.Serialization.XmlTextAttribute()]
        public ulong Value
        {
            // For example, Value 12345 with tipointroduccion 1 is written as <NUMERO_REGISTRO_IVA
            // tipointroduccion="1">12345</NUMERO_REGISTRO_IVA>, with the element name taken from
            // the parent property.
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

    /// <remarks/>
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true)]
    [System.SerializableAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class XMLFACTURAFACTURAEMISOR
    {

        /// <summary>
        /// A byte, so the element text must be a whole number from 0 to 255; both type members here
        /// are child elements, not attributes.
        /// </summary>
        private byte tIPOPERSONAField;

        private byte tIPORESIDENCIAField;

        /// <summary>
        /// Plain text; no format check happens in this class.
        /// </summary>
        private string nIFField;

        private string nOMBREField;

        /// <summary>
        /// Typed as object, so any content is accepted and read back untyped, typically as XML
        /// nodes.
        /// </summary>
        private object dIRECCIONField;

        /// <summary>
        /// Typed as object like DIRECCION. A string assigned here is written with an xsi:type
        /// attribute, while XML read without that attribute comes back as nodes instead of a
        /// string.
        /// </summary>
        private object cODPOSTALField;

        private object cIUDADField;

        private object pROVINCIAField;

        /// <remarks/>
        public byte TIPOPERSONA
        {
            get
            {
                return this.tIPOPERSONAField;
            }
            set
            {
                this.tIPOPERSONAField = value;
            }
        }

        /// <remarks/>
        public byte TIPORESIDENCIA
        {
            get
            {
                return this.tIPORESIDENCIAField;
            }
            set
            {
                this.tIPORESIDENCIAField = value;
            }
        }

        /// <remarks/>
        public string NIF
        {
            get
            {
                return this.nIFField;
            }
            set
            {
                this.nIFField = value;
            }
        }

        /// <remarks/>
        public string NOMBRE
        {
            get
            {
                return this.nOMBREField;
            }
            set
            {
                this.nOMBREField = value;
            }
        }

        /// <remarks/>
        public object DIRECCION
        {
            get
            {
                return this.dIRECCIONField;
            }
            set
            {
                this.dIRECCIONField = value;
            }
        }

        /// <remarks/>
        public object CODPOSTAL
        {
            get
            {
                return this.cODPOSTALField;
            }
            set
            {
                this.cODPOSTALField = value;
            }
        }

        /// <remarks/>
        public object CIUDAD
        {
            get
            {
                return this.cIUDADField;
            }
            set
            {
                this.cIUDADField = value;
            }
        }

        /// <remarks/>
        public object PROVINCIA
        {
            get
            {
                return this.pROVINCIAField;
            }
            set
            {
                this.pROVINCIAField = value;
            }
        }
    }

    /// <remarks/>
    [System.SerializableAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class XMLFACTURAFACTURAFECHA
    {

        /// <summary>
        /// Unlike the sibling types this one is not marked anonymous, so it is serialized as a
        /// named XML type.
        /// </summary>
        private System.Int32 tipointroduccionField;

        /// <summary>
        /// Nullable, so an unset date can stay null; it is written as the element's text through
        /// Texto, because XmlText cannot take a nullable value.
        /// </summary>
        private System.Nullable<System.DateTime> valueField;

        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public System.Int32 tipointroduccion
        {
            // Int32 here, unlike the byte attributes on the sibling elements, so this attribute
            // also accepts values above 255 and negative values.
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
        [System.Xml.Serialization.XmlIgnoreAttribute()]
        public System.Nullable<System.DateTime> Value
        {
            // Excluded from the XML by XmlIgnore: code works with the date through this property,
            // while Texto carries it in the XML.
            get
            {
                return this.valueField;
            }
            set
            {
                this.valueField = value;
            }
        }

        /// <summary>
        /// The date as the element's text, like the sibling elements; empty when Value is null.
        /// </summary>
        [System.Xml.Serialization.XmlTextAttribute()]
        public string Texto
        {
            // Round-trip text keeps the DateTime kind: an unspecified 2024-03-05 14:07 gives
            // 2024-03-05T14:07:00, a UTC value adds Z, and a local value adds its offset.
            get
            {
                return this.valueField.HasValue ? System.Xml.XmlConvert.ToString(this.valueField.Value, System.Xml.XmlDateTimeSerializationMode.RoundtripKind) : null;
            }
            // The serializer calls this while reading. Blank text leaves Value null, text with an
            // offset is converted to local time, and unparseable text throws, which fails the
            // whole deserialization.
            set
            {
                this.valueField = string.IsNullOrEmpty(value) ? (System.DateTime?)null : System.Xml.XmlConvert.ToDateTime(value, System.Xml.XmlDateTimeSerializationMode.RoundtripKind);
            }
        }
    }


    /// <remarks/>
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true)]
    [System.SerializableAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class XMLFACTURAFACTURARETENCION
    {

        /// <summary>
        /// Same layout as NUMERO_REGISTRO_IVA: a byte attribute next to the element's text.
        /// </summary>
        private byte tipointroduccionField;

        /// <summary>
        /// The retention is kept as a whole number from 0 to 255; a decimal value fails to
        /// deserialize.
        /// </summary>
        private byte valueField;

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
        public byte Value
        {
            // For example, 15 with the attribute never set is written as <RETENCION
            // tipointroduccion="0">15</RETENCION>.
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

    /// <remarks/>
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true)]
    [System.SerializableAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class XMLFACTURAFACTURAREGISTROIVA
    {

        /// <summary>
        /// Kept as text rather than a number, so a rate written as 21 or 21.00 stays exactly as
        /// written and is never normalized.
        /// </summary>
        private string tIPOIVAField;

        /// <summary>
        /// Each REGISTROIVA entry pairs one base object with one amount object; nothing here checks
        /// that the amount agrees with the base and rate.
        /// </summary>
        private XMLFACTURAFACTURAREGISTROIVABASEIMPONIBLE bASEIMPONIBLEField;

        private XMLFACTURAFACTURAREGISTROIVAIMPORTEIVA iMPORTEIVAField;

        /// <remarks/>
        public string TIPOIVA
        {
            get
            {
                return this.tIPOIVAField;
            }
            set
            {
                this.tIPOIVAField = value;
            }
        }

        /// <remarks/>
        public XMLFACTURAFACTURAREGISTROIVABASEIMPONIBLE BASEIMPONIBLE
        {
            get
            {
                return this.bASEIMPONIBLEField;
            }
            set
            {
                this.bASEIMPONIBLEField = value;
            }
        }

        /// <remarks/>
        public XMLFACTURAFACTURAREGISTROIVAIMPORTEIVA IMPORTEIVA
        {
            get
            {
                return this.iMPORTEIVAField;
            }
            set
            {
                this.iMPORTEIVAField = value;
            }
        }
    }

    /// <remarks/>
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType = true)]
    [System.SerializableAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    public class XMLFACTURAFACTURALINEADETALLE
    {

        /// <summary>
        /// Defaults to an empty string, so the element is written even when no product code is set.
        /// </summary>
        private string cODIGIPRODUCTOField = "";

        /// <summary>
        /// Unlike FECHA on the parent element, this date is plain text with no default, so it is
        /// omitted when null and never parsed.
        /// </summary>
        private string fECHAfIELD;

        /// <summary>
        /// No default, so a line without a description writes no DESCRIPCION element, unlike the
        /// amount members below.
        /// </summary>
        private string dESCRIPCIONField;

        /// <summary>
        /// Amounts are strings with "0" defaults, so they are written even when unset and their
        /// number format is never validated.
        /// </summary>
        private string cANTIDADField = "0";

        /// <summary>
        /// Units defaults to "1" rather than "0", so a line with no units set counts as one unit.
        /// </summary>
        private string uNIDADESield = "1";

        private string iMPORTEUNITARIOField = "0";

        private string iMPORTEIVAField = "0";

        /// <summary>
        /// Stored as given; nothing here multiplies units by unit price or adds the IVA amount to
        /// check this total.
        /// </summary>
        private string tOTALField = "0";





        /// <remarks/>
        public string CODIGOPRODUCTO
        {
            // The property name CODIGOPRODUCTO sets the XML element name; the backing field's
            // spelling has no effect on it.
            get
            {
                return this.cODIGIPRODUCTOField;
            }
            set
            {
                // Assigning null replaces the empty-string default, so the element is then left
                // out when writing.
                this.cODIGIPRODUCTOField = value;
            }
        }

        /// <remarks/>
        public string FECHA
        {
            get
            {
                return this.fECHAfIELD;
            }
            set
            {
                this.fECHAfIELD = value;
            }
        }

        /// <remarks/>
        public string DESCRIPCION
        {
            get
            {
                return this.dESCRIPCIONField;
            }
            set
            {
                this.dESCRIPCIONField = value;
            }
        }

        /// <remarks/>
        public string CANTIDAD
        {
            get
            {
                return this.cANTIDADField;
            }
            set
            {
                // Any string is accepted, including one that is not a number; the "0" default
                // holds only until something is assigned.
                this.cANTIDADField = value;
            }
        }

        /// <remarks/>
        public string UNIDADES
        {
            get
            {
                return this.uNIDADESield;
            }
            set
            {
                // Assigning null drops the "1" default, and UNIDADES is then omitted from the
                // output.
                this.uNIDADESield = value;
            }
        }

        /// <remarks/>
        public string IMPORTEUNITARIO
        {
            get
            {
                return this.iMPORTEUNITARIOField;
            }
            set
            {
                this.iMPORTEUNITARIOField = value;
            }
        }

        /// <remarks/>
        public string IMPORTEIVA
        {
            get
            {
                return this.iMPORTEIVAField;
            }
            set
            {
                this.iMPORTEIVAField = value;
            }
        }

        /// <remarks/>
        public string TOTAL
        {
            get
            {
                return this.tOTALField;
            }
            set
            {
                // Like the other amounts, a null TOTAL removes its element from the written XML,
                // and reading XML without the element leaves the "0" default in place.
                this.tOTALField = value;
            }
        }
    }

}
