using Xunit;

namespace CsTests
{
    public class OpcionesFirmaTests
    {
        [Fact]
        public void PropiedadesENI_KeepsWhatIsSet()
        {
            var eni = new OpcionesFirma.PropiedadesENI { ENI = true, Organo = "E00000001" };
            Assert.True(eni.ENI);
            Assert.Equal("E00000001", eni.Organo);
        }
    }
}
