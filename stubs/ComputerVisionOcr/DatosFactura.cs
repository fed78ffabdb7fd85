// Part of the OCR stand-ins: the invoice data that plain patterns find in the text read (Spanish invoices).
using System;
using System.Globalization;
using System.Linq;
using System.Text.RegularExpressions;

namespace ComputerVisionOcr
{
    public class DatosFactura
    {
        public string Proveedor, NifProveedor, NifCliente, Numero;
        public DateTime? Fecha;
        public double? Base, Iva, Total;

        private static readonly CultureInfo Es = new CultureInfo("es-ES");

        /// <summary>The last amount (1.234,56) on the first line that holds the label.</summary>
        private static double? Importe(string[] lineas, string etiqueta)
        {
            var linea = lineas.FirstOrDefault(l => Regex.IsMatch(l, etiqueta, RegexOptions.IgnoreCase) && Regex.IsMatch(l, @"\d,\d\d"));
            var m = linea == null ? null : Regex.Matches(linea, @"\d[\d.]*,\d\d").Cast<Match>().LastOrDefault();
            return m == null ? (double?)null : double.Parse(m.Value, Es);
        }

        public static DatosFactura Extraer(string texto)
        {
            var lineas = texto.Split('\n').Select(l => l.Trim()).Where(l => l != "").ToArray();
            var nifs = Regex.Matches(texto, @"\b([A-HJNP-SUVW]\d{7}[0-9A-J]|\d{8}[A-Z])\b").Cast<Match>().Select(m => m.Value).Distinct().ToList();
            var datos = new DatosFactura
            {
                Proveedor = lineas.FirstOrDefault(),
                NifProveedor = nifs.FirstOrDefault(),
                NifCliente = nifs.Skip(1).FirstOrDefault(),
                Base = Importe(lineas, @"\bbase"),
                Iva = Importe(lineas, @"\bi\.?v\.?a\b|\bcuota"),
                Total = Importe(lineas, @"\btotal"),
            };
            var numero = Regex.Match(texto, @"(?i)factura\s*(n[º°o.]*\s*)?:?\s*(\S*\d\S*)");
            if (numero.Success) datos.Numero = numero.Groups[2].Value;
            var fecha = Regex.Match(texto, @"\b(\d{1,2})[/\-.](\d{1,2})[/\-.](\d{4})\b");
            if (fecha.Success) datos.Fecha = new DateTime(int.Parse(fecha.Groups[3].Value), int.Parse(fecha.Groups[2].Value), int.Parse(fecha.Groups[1].Value));
            return datos;
        }
    }
}
