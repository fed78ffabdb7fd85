/*
 * Tests ColItem, a collection of CItem text-value pairs. Items keep the order in which they were
 * added. Item looks text up ignoring case and returns the first match, or null when nothing
 * matches. Remove drops every equal item, and CopyTo writes only as far as the target array
 * reaches.
 */
using System.Linq;
using PririLia;
using Xunit;

namespace CsTests
{
    public class PririLiaTests
    {
        /// <summary>
        /// Adds one CItem per tuple, in argument order.
        /// </summary>
        static ColItem Coleccion(params (string texto, object valor)[] items)
        {
            var col = new ColItem();
            foreach (var i in items) col.Add(new CItem(i.texto, i.valor));
            return col;
        }

        [Fact]
        public void Items_AreKeptInOrderAndEnumerated()
        {
            var col = Coleccion(("Uno", 1), ("Dos", 2), ("Tres", 3));
            Assert.Equal(3, col.Count);
            Assert.Equal(new[] { "Uno", "Dos", "Tres" }, col.Select(i => i.Texto));
            // The stored value is the int 2 but the probe passes the string "2", and Contains is
            // still expected to find it. The next line expects lowercase "dos" to miss, so the
            // text comparison in Contains is case-sensitive.
            Assert.True(col.Contains(new CItem("Dos", "2")));
            Assert.False(col.Contains(new CItem("dos", 2)));
            col.Clear();
            Assert.Empty(col);
        }

        [Fact]
        public void Item_LooksUpTextIgnoringCase()
        {
            var col = Coleccion(("Factura", "F"), ("FACTURA", "G"), ("Albarán", "A"));
            // The two entries differ only in case, and the lookup is expected to return the first
            // one added, "F".
            Assert.Equal("F", col.Item("factura").Valor);
            Assert.Equal("A", col.Item("ALBARÁN").Valor);
            Assert.Null(col.Item("Ticket"));
        }

        [Fact]
        public void Remove_DropsEveryMatchAndKeepsTheRest()
        {
            var col = Coleccion(("A", 1), ("B", 2), ("A", 1), ("C", 3));
            // Both "A" items go in a single call, and true is returned because at least one item
            // was removed.
            Assert.True(col.Remove(new CItem("A", 1)));
            Assert.Equal(new[] { "B", "C" }, col.Select(i => i.Texto));
            col.Remove(new CItem("B", 2));
            col.Remove(new CItem("C", 3));
            Assert.Equal(0, col.Count);
        }

        [Fact]
        public void CopyTo_StopsWhenTheTargetIsFull()
        {
            var destino = new CItem[2];
            // Copying three items from index 1 into a two-slot array leaves slot 0 null and puts
            // "A" in slot 1. The test expects no exception for the items that do not fit.
            Coleccion(("A", 1), ("B", 2), ("C", 3)).CopyTo(destino, 1);
            Assert.Null(destino[0]);
            Assert.Equal("A", destino[1].Texto);
        }
    }
}
