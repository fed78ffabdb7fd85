/*
 * Declares the item array and the dispatch interfaces that ColItem and its nested enumerator
 * expose to COM; each interface has a fixed Guid and every member a DispId, which late-bound
 * callers use.
 */
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace PririLia
{
    /// <summary>
    /// The item array and the COM interfaces of ColItem and its enumerator.
    /// </summary>
    public partial class ColItem : ColItem._ColItem
    {
        private CItem[] m_ArrayItems;

        /// <summary>
        /// COM clients bind to this Guid and to the DispIds, so changing any of them breaks clients
        /// built against the old values.
        /// </summary>
        [Guid("64670d04-f586-45b2-ac35-821bc38fe2ad")]
        [ComVisible(true)]
        public interface _ColItem
        {
            [DispId(1)] void Add(CItem item);
            [DispId(2)] void Clear();
            [DispId(3)] bool Contains(CItem item);
            [DispId(4)] void CopyTo(CItem[] array, int arrayIndex);
            [DispId(5)] int Count { [DispId(5)] get; }
            [DispId(6)] bool Remove(CItem item);
            [DispId(7)] CItem Item(string texto);
            /// <summary>
            /// C# cannot overload on return type alone, so the non-generic enumerator needs the
            /// separate name GetEnumerator1.
            /// </summary>
            [DispId(8)] IEnumerator<CItem> GetEnumerator();
            [DispId(9)] System.Collections.IEnumerator GetEnumerator1();
        }

        public partial class CEnumerador_Item : CEnumerador_Item._CEnumerador_Item
        {
            private int m_nActual;
            private CItem[] m_TodosItems;
            private bool disposedValue;

            [Guid("05A8624A-ACF8-4434-A61B-2BB730DDA30A")]
            [ComVisible(true)]
            public interface _CEnumerador_Item
            {
                [DispId(1)] CItem Current { [DispId(1)] get; }
                [DispId(2)] bool MoveNext();
                [DispId(3)] void Reset();
                [DispId(4)] void Dispose();
            }
        }
    }
}
