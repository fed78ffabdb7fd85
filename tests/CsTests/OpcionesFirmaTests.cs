/*
 * Checks that a PropiedadesFirma value survives a DataContractSerializer round trip through a
 * memory stream. Every field set on it, including a negative page number and a fractional
 * coordinate, must read back equal after the write and the read.
 */
using System.IO;
using System.Runtime.Serialization;
using OpcionesFirma;
using Xunit;

namespace CsTests
{
    public class OpcionesFirmaTests
    {
        [Fact]
        public void PropiedadesFirma_CrossesTheSigningServerChannel()
        {
            var opciones = new PropiedadesFirma { sha = "512", firmavisible = true, pagFirmaVisible = -1, coordHFV = 12.5, anchoFV = 90, url_selladoTiempo = "http://127.0.0.1:8318/tsa" };
            var serializador = new DataContractSerializer(typeof(PropiedadesFirma));
            using (var ms = new MemoryStream())
            {
                serializador.WriteObject(ms, opciones);
                // Rewinding is required: WriteObject leaves the position at the end of the stream,
                // and ReadObject would start reading there and find no data.
                ms.Position = 0;
                var recibidas = (PropiedadesFirma)serializador.ReadObject(ms);
                Assert.Equal("512", recibidas.sha);
                Assert.True(recibidas.firmavisible);
                Assert.Equal(-1, recibidas.pagFirmaVisible);
                Assert.Equal(12.5, recibidas.coordHFV);
                Assert.Equal(90, recibidas.anchoFV);
                Assert.Equal("http://127.0.0.1:8318/tsa", recibidas.url_selladoTiempo);
            }
        }
    }
}
