/*
 * Keeps CItem entries in a plain array that is null when empty and is reallocated by Add and
 * Remove. This lets combos and list boxes show Texto while callers keep Valor. Each operation is
 * reachable through ICollection<CItem>, through the COM interface _ColItem, or directly, and the
 * first two forward to the public method. Contains and Remove match on both Texto,
 * case-sensitively, and Valor, whereas Item matches on text alone and ignores case. Enumeration
 * goes through the nested CEnumerador_Item, which walks the array reference it was handed when it
 * was created.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using ComClassAttribute = Microsoft.VisualBasic.ComClassAttribute;

namespace PririLia
{
    /// <summary>
    /// Colección de Items para que sea "más fácil" disponer de datos en Combos y ListBox
    /// </summary>
    [Guid("c478f15f-2514-4897-9d1e-24b04be74a5a")]
    [ClassInterface(ClassInterfaceType.None)]
    [ComClass("c478f15f-2514-4897-9d1e-24b04be74a5a", "64670d04-f586-45b2-ac35-821bc38fe2ad", "33a45d26-3ba0-4e58-9e85-9d5967eb8edd")]
    public partial class ColItem : ICollection<CItem>
    {
        void ICollection<CItem>.Add(CItem item) => Add(item);
        void _ColItem.Add(CItem item) => Add(item);
        public void Add(CItem item)
        {
            // A null array counts as empty, so the first Add starts from n = 0.
            int n = 0;
            if (m_ArrayItems != null)
                n = m_ArrayItems.Length;

            // Every Add builds a new array one slot longer and copies the old contents across. For
            // example, 3 items give a 4-slot array with the new item at index 3. The checked
            // addition throws on overflow instead of wrapping.
            m_ArrayItems = (CItem[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(m_ArrayItems, new CItem[checked(n + 1)]);
            m_ArrayItems[n] = item;
        }

        void ICollection<CItem>.Clear() => Clear();
        void _ColItem.Clear() => Clear();
        public void Clear()
        {
            // An empty collection is represented by null, not by a zero-length array, and Count
            // and the other members test for it.
            m_ArrayItems = null;
        }

        bool ICollection<CItem>.Contains(CItem item) => Contains(item);
        bool _ColItem.Contains(CItem item) => Contains(item);
        public bool Contains(CItem item)
        {
            if (m_ArrayItems != null)
            {
                foreach (CItem o in m_ArrayItems)
                {
                    // Any exception thrown while comparing, such as one from a null element or a
                    // null item, is swallowed and the loop moves on. A failed comparison therefore
                    // counts as no match.
                    try
                    {
                        // Passing false to CompareString gives a binary, case-sensitive text
                        // comparison. Valor is compared with Visual Basic's Object equality
                        // operator rather than by reference.
                        if (Microsoft.VisualBasic.CompilerServices.Operators.CompareString(o.Texto, item.Texto, false) == 0 && Microsoft.VisualBasic.CompilerServices.Operators.ConditionalCompareObjectEqual(o.Valor, item.Valor, false))
                            return true;
                    }
                    catch (Exception ex)
                    {
                        // These two calls set and then clear the Visual Basic error state, so the
                        // exception leaves no trace.
                        Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ex);
                        Microsoft.VisualBasic.CompilerServices.ProjectData.ClearProjectError();
                    }
                }
            }

            return false;
        }

        void ICollection<CItem>.CopyTo(CItem[] array, int arrayIndex)
        {
            CopyTo(array, arrayIndex);
        }

        void _ColItem.CopyTo(CItem[] array, int arrayIndex)
        {
            CopyTo(array, arrayIndex);
        }

        public void CopyTo(CItem[] array, int arrayIndex)
        {
            if (m_ArrayItems != null)
            {
                if (array != null)
                {
                    // A null target or a start index past the end copies nothing, and no exception
                    // is raised.
                    if (arrayIndex < array.Length)
                    {
                        int m = 0;
                        foreach (CItem o in m_ArrayItems)
                        {
                            // Copying stops as soon as the target is full. For example, with a
                            // 5-slot target, arrayIndex 3 and 4 items, only the first two items
                            // land in slots 3 and 4.
                            if (arrayIndex + m < array.Length)
                                array[arrayIndex + m] = o;
                            else
                                return;

                            m = m + 1;
                        }
                    }
                }
            }
        }

        int ICollection<CItem>.Count => Count;
        public int Count
        {
            get
            {
                if (m_ArrayItems == null)
                    return 0;

                return m_ArrayItems.Length;
            }
        }

        bool ICollection<CItem>.IsReadOnly => IsReadOnly;

        public bool IsReadOnly
        {
            get
            {
                return false;
            }
        }

        bool ICollection<CItem>.Remove(CItem item) => Remove(item);
        bool _ColItem.Remove(CItem item) => Remove(item);
        /// <summary>
        /// Every matching item is nulled, not just the first, and the result is true when
        /// something was removed.
        /// </summary>
        public virtual bool Remove(CItem item)
        {
            bool eliminado = false;
            if (m_ArrayItems != null)
            {
                int n = 0;
                // The counter n tracks the element's index because foreach gives no index.
                foreach (var m in m_ArrayItems)
                {
                    try
                    {
                        // The match rule is the same as in Contains: case-sensitive Texto plus
                        // Visual Basic Object equality on Valor. Comparison exceptions are
                        // swallowed.
                        if (Microsoft.VisualBasic.CompilerServices.Operators.CompareString(m.Texto, item.Texto, false) == 0 && Microsoft.VisualBasic.CompilerServices.Operators.ConditionalCompareObjectEqual(m.Valor, item.Valor, false))
                        {
                            m_ArrayItems[n] = null;
                            eliminado = true;
                        }
                    }
                    catch (Exception ex)
                    {
                        Microsoft.VisualBasic.CompilerServices.ProjectData.SetProjectError(ex);
                        Microsoft.VisualBasic.CompilerServices.ProjectData.ClearProjectError();
                    }

                    n = n + 1;
                }

                // The nulled slots are compacted out through an object[] alias before the array is
                // cast back and resized using the count that EliminarNulos returns.
                object[] arr = m_ArrayItems;
                n = GartaRia.M_Arrays.EliminarNulos(ref arr);
                m_ArrayItems = (CItem[])arr;
                m_ArrayItems = (CItem[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(m_ArrayItems, new CItem[checked(n + 1)]);
            }

            return eliminado;
        }

        /// <summary>
        /// Recupera un item en base al texto dado.
        /// <para></para>
        /// No distingue entre mayúsculas y minúsculas.
        /// </summary>
        /// <param name="texto">Texto a buscar</param>
        /// <returns>Valor del Item o Null</returns>
        public CItem Item(string texto)
        {
            if (m_ArrayItems != null && m_ArrayItems.Length >= 1)
            {
                foreach (CItem m in m_ArrayItems)
                {
                    // Both sides are upper-cased before a binary comparison, so "abc" and "ABC"
                    // both become "ABC" and match. The first match in insertion order wins.
                    if (Microsoft.VisualBasic.CompilerServices.Operators.CompareString(m.Texto.ToUpper(), texto.ToUpper(), false) == 0)
                        return m;
                }
            }

            return null;
        }

        #region IEnumerable

        IEnumerator<CItem> IEnumerable<CItem>.GetEnumerator() => GetEnumerator();

        IEnumerator<CItem> _ColItem.GetEnumerator() => GetEnumerator();

        /// <summary>
        /// The enumerator receives the current array reference. Add replaces that array with a new
        /// one, so an enumerator already created keeps walking the old contents.
        /// </summary>
        public IEnumerator<CItem> GetEnumerator() => new CEnumerador_Item(m_ArrayItems);

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() => GetEnumerator1();

        System.Collections.IEnumerator _ColItem.GetEnumerator1() => GetEnumerator1();

        public System.Collections.IEnumerator GetEnumerator1() => new CEnumerador_Item(m_ArrayItems);
        #endregion

        [Guid("C9B66B0A-9597-4fae-9A79-2EF295372775")]
        [ClassInterface(ClassInterfaceType.None)]
        [ComClass("C9B66B0A-9597-4fae-9A79-2EF295372775", "05A8624A-ACF8-4434-A61B-2BB730DDA30A", "EA7111B8-0D96-4e80-9C6D-365A60A82D37")]
        public partial class CEnumerador_Item : IEnumerator<CItem>
        {
            CItem IEnumerator<CItem>.Current => Current;
            public CItem Current
            {
                get
                {
                    if (m_TodosItems == null)
                        return null;
                    // Reading Current after MoveNext has returned false raises a plain Exception
                    // rather than InvalidOperationException.
                    if (m_nActual >= m_TodosItems.Length)
                        throw new Exception("Indice fuera de los límites de la matriz");

                    return m_TodosItems[m_nActual];
                }
            }

            object System.Collections.IEnumerator.Current => Current1;

            public object Current1
            {
                get
                {
                    if (m_TodosItems == null)
                        return null;
                    if (m_nActual >= m_TodosItems.Length)
                        throw new Exception("Indice fuera de los límites de la matriz");

                    return m_TodosItems[m_nActual];
                }
            }

            bool System.Collections.IEnumerator.MoveNext() => MoveNext();
            bool _CEnumerador_Item.MoveNext() => MoveNext();
            public bool MoveNext()
            {
                // The index is advanced before the bounds test. Starting from -1, the first call
                // moves to 0, and a null or empty array yields false at once.
                m_nActual = checked(m_nActual + 1);

                if (m_TodosItems == null)
                    return false;

                if (m_nActual >= m_TodosItems.Length)
                    return false;

                return true;
            }

            void System.Collections.IEnumerator.Reset() => Reset();
            void _CEnumerador_Item.Reset() => Reset();
            public void Reset()
            {
                m_nActual = -1;
            }

            internal CEnumerador_Item(CItem[] datos)
            {
                // An index of -1 places the cursor before the first element, as IEnumerator
                // requires. Reset restores the same value.
                m_nActual = -1;
                disposedValue = false;

                m_TodosItems = datos;
            }

            // IDisposable
            protected virtual void Dispose(bool disposing)
            {
                // Disposing only records the flag. MoveNext and Current never check it, so
                // enumeration still works after Dispose.
                disposedValue = true;
            }

            public void Dispose()
            {
                Dispose(true);
                GC.SuppressFinalize(this);
            }

            void IDisposable.Dispose() => Dispose();
            void _CEnumerador_Item.Dispose() => Dispose();
        }
    }
}
