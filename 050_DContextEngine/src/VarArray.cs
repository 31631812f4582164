/*
 * A growable array used for fields and lines. It grows by one slot on each Add and shrinks by one
 * on each removal. m_bInit records whether the backing array holds any elements, and Count is
 * derived from the array length. The indexer throws a COMException when the array is empty or the
 * index lies past the end.
 */
using System;
using System.Runtime.InteropServices;

namespace DContextEngine
{
    internal class VarArray<T>: IGenCloneable<VarArray<T>>
    {
        private const int vbObjectError = -2147221504;

        /// <summary>
        /// Its length always equals Count while m_bInit is true.
        /// </summary>
        private T[] m_Arr;
        /// <summary>
        /// False means empty regardless of what m_Arr still holds.
        /// </summary>
        private bool m_bInit;

        public VarArray()
        {
            m_bInit = false;
        }

        /// <summary>
        /// Builds a new array holding the same element references, so reference-type items are
        /// shared with the original.
        /// </summary>
        public VarArray<T> Clone()
        {
            VarArray<T> newInstance = new VarArray<T>();

            for (int i = 0; i < Count; i++)
            {
                newInstance.Add(this.m_Arr[i]);
            }
            return newInstance;
        }

        /// <summary>
        /// Only the upper bound is checked; a negative position reports true.
        /// </summary>
        public bool Exists(ref int pos)
        {
            try
            {
                return (pos < Count);
            }
            catch (Exception exception)
            {
                throw;
            }
        }

        public T this[int pos]
        {
            get
            {
                try
                {
                    if (!m_bInit)
                    {
                        COMException exception1 = new COMException("VarArray contains no values", -2147220504);
                        exception1.Source = "VarArray2::Item (Get)";
                        throw exception1;
                    }
                    // Negative positions pass this test and fail inside the array access itself,
                    // with IndexOutOfRangeException.
                    if (pos > m_Arr.GetUpperBound(0))
                    {
                        COMException exception3 = new COMException("Index out of bounds", -2147220504);
                        exception3.Source = "VarArray2::Item (Get)";
                        throw exception3;
                    }
                    return m_Arr[pos];
                }
                catch (Exception exception)
                {
                    throw;
                }
            }
            set
            {
                try
                {
                    if (!m_bInit)
                    {
                        COMException exception1 = new COMException("VarArray contains no values", -2147220504);
                        exception1.Source = "VarArray2::Item (Get)";
                        throw exception1;
                    }
                    if (pos > m_Arr.GetUpperBound(0))
                    {
                        COMException exception3 = new COMException("Index out of bounds", -2147220504);
                        exception3.Source = "VarArray2::Item (Get)";
                        throw exception3;
                    }
                    m_Arr[pos] = value;
                }
                catch (Exception exception)
                {
                    throw;
                }
            }
        }

        public int Count
        {
            get
            {
                try
                {
                    if (m_bInit)
                        return m_Arr.GetUpperBound(0) + 1;
                    else
                        return 0;
                }
                catch (Exception exception)
                {
                    throw;
                }
            }
        }

        /// <summary>
        /// Each Add resizes and copies the whole array, so building n items copies about n*n/2
        /// elements.
        /// </summary>
        public void Add(T Item)
        {
            try
            {
                if (!m_bInit)
                {
                    m_Arr = new T[1];
                    m_bInit = true;
                }
                else
                {
                    System.Array.Resize(ref m_Arr, m_Arr.GetUpperBound(0) + 2);
                }
                m_Arr[m_Arr.GetUpperBound(0)] = Item;
            }
            catch (Exception exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Indexes out of range are ignored. Later items shift down one place and the last slot is
        /// dropped.
        /// </summary>
        public void Remove(int ItemNr)
        {
            if (ItemNr < 0)
                return;

            if (ItemNr >= Count)
                return;

            for (int i = ItemNr; i < Count-1; i++)
                m_Arr[i] = m_Arr[i + 1];

            RemoveLast();
        }

        /// <summary>
        /// With one element left only the flag is cleared, and the next Add allocates a fresh
        /// array.
        /// </summary>
        public void RemoveLast()
        {
            try
            {
                if (m_Arr.GetUpperBound(0) > 0)
                {
                    System.Array.Resize(ref m_Arr, m_Arr.GetUpperBound(0));
                }
                else
                {
                    m_bInit = false;
                }
            }
            catch (Exception exception)
            {
                throw;
            }
        }

        /// <summary>
        /// Only the flag is cleared; the old elements stay referenced until the next Add replaces
        /// the array.
        /// </summary>
        public void RemoveAll()
        {
            try
            {
                m_bInit = false;
            }
            catch (Exception exception)
            {
                throw;
            }
        }

    }
}
