/*
 * Managed wrappers over native reader parameter objects and over a native vector of them, built
 * the same way as the preprocessing wrappers. ReaderPar adopts an existing native object or is
 * built through its parameterless constructor, and it reads and writes the document text mode on
 * the native side. ReaderPars presents the native vector as an indexable, enumerable collection.
 * Its managed wrapper cache is padded to the native size, filled lazily on read, overwritten on
 * assignment and emptied with the native elements by Clear. Disposal releases managed members
 * first and then native state through _TidyNative.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using BRAROZO.X4D.RecoParameters;
using std;

namespace BRAROZO.X4D.AnalyzeEvents
{
    /// <summary>
    /// Values 0 to 2 are cast directly to and from the native text mode enum by
    /// ReaderPar.DocumentTextMode, so their numbers must stay aligned with it.
    /// </summary>
    public enum DocumentTextMode
    {
        OnlyDocumentText = 0,
        IgnoreDocumentText = 1,
        MixDocumentText = 2
    }

    public unsafe partial class ReaderPar : IDisposable
    {
        #region import

        /// <summary>
        /// Adopts a native object owned elsewhere, such as a vector element from the ReaderPars
        /// indexer, and adds one to the int at offset 24.
        /// </summary>
        internal ReaderPar(CAEReaderPar* pReaderPar)
        {
            m_pReaderPar = pReaderPar;
            *(int*)((byte*)m_pReaderPar + 24) += 1;
            m_bDisposed = false;
            m_IEnginePar = null;
        }

        /// <summary>
        /// Delegates to the constructor taking an empty name and no image preprocessing, so this
        /// instance owns its own native reader parameter.
        /// </summary>
        internal ReaderPar()
            : this("", ImagePreprocessing.None)
        {
        }

        /// <summary>
        /// Returns the stored pointer unchecked; a null argument throws NullReferenceException.
        /// </summary>
        internal static unsafe CAEReaderPar* ToNative(ReaderPar readerPar)
        {
            return readerPar.m_pReaderPar;
        }

        private unsafe CAEReaderPar* m_pReaderPar;
        private bool m_bDisposed;
        /// <summary>
        /// Engine parameters released in _Tidy when they implement IDisposable.
        /// </summary>
        private IEnginePar m_IEnginePar;
        /// <summary>
        /// Filled on first read of PreprocessingPars; released by _TidyNative.
        /// </summary>
        private PreprocessingPars m_PreprocessingPars;
        #endregion

        #region private/protected methods

        private void _Tidy()
        {
            if (!m_bDisposed)
            {
                // Set first so later calls do nothing; the engine parameters are released before
                // native state.
                m_bDisposed = true;
                IDisposable disposable = m_IEnginePar as IDisposable;
                if (disposable != null)
                {
                    disposable.Dispose();
                }
                m_IEnginePar = null;

                _TidyNative();
            }
        }

        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                _Tidy();
            }
            else
            {
                // Not disposing: only native state is released.
                _TidyNative();
            }

        }
        #endregion

        #region public methods

        public void set_Property(string name, object value)
        {
        }

        public object get_Property(String name)
        {
            // Only the exact string "version" returns the boxed int 1; set_Property discards every
            // name and value.
            if (name == "version")
            {
                return 1;
            }

            return null;
        }
        #endregion

        #region public properties
        public unsafe DocumentTextMode DocumentTextMode
        {
            get
            {

                // Both accessors copy the pointer and throw ApplicationException when it is null,
                // without calling into native code.
                CAEReaderPar* pReaderPar = m_pReaderPar;

                if (pReaderPar == null)
                {
                   throw new System.ApplicationException("Invalid Reader Parameter");
                }
                
                return (DocumentTextMode)(Native.GetDocumentTextMode(pReaderPar));
            }

            set
            {
                CAEReaderPar* pReaderPar = m_pReaderPar;

                if (pReaderPar == null)
                {
                   throw new System.ApplicationException("Invalid Reader Parameter");
                }

                // The value is cast by number with no range check, so an undefined value such as
                // (DocumentTextMode)7 reaches native code unchanged.
                Native.SetDocumentTextMode(pReaderPar, (EAEDocumentTextMode)(value));
            }
        }
        #endregion

        #region public methods

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
        #endregion
    }

    public unsafe partial class ReaderPars : IDisposable, IEnumerable
    {
        #region import

        /// <summary>
        /// Wraps an existing native container and pads the wrapper cache with one null per native
        /// element, so any valid index can be cached later.
        /// </summary>
        internal ReaderPars(CAEReaderPars* pReaderPars)
        {
            m_pReaderPars = pReaderPars;
            *(int*)((byte*)m_pReaderPars + 4) += 1;
            m_bDisposed = false;

            // Count is (int at offset 24 - int at offset 20) >> 3, one 8-byte element per step, so
            // bounds 24 bytes apart mean 3 elements.
            int Size = (*(int*)((byte*)m_pReaderPars + 24) - *(int*)((byte*)m_pReaderPars + 20)) >> 3;
            m_ReaderPars = new List<ReaderPar>(Size);
            
            if(0 < Size)
            {
                int Cnt = Size;
                do  
                {
                    m_ReaderPars.Add(null);
                    --Cnt;
                } while (Cnt > 0);  
            }
        }

        internal static unsafe CAEReaderPars* ToNative(ReaderPars readerPars)
        {
            return readerPars.m_pReaderPars;
        }

        private unsafe CAEReaderPars* m_pReaderPars;
        private bool m_bDisposed;
        private List<ReaderPar> m_ReaderPars;
       #endregion

        #region constructors and destructors

        public unsafe ReaderPars()
        {
            // Allocates 52 bytes and constructs an empty container in place; if construction
            // throws, the block is deleted and the exception rethrown.
            CAEReaderPars* pReaderPars = (CAEReaderPars*)Native.@new(52u);
            try
            {
                if (pReaderPars != null)
                {
                    m_pReaderPars = Native.ConstructReaderPars(pReaderPars);
                }
                else
                {
                    m_pReaderPars = null;
                }
            }
            catch
            {
                Native.delete(pReaderPars);
                throw;
            }

            *(int*)((byte*)m_pReaderPars + 4) += 1;

            m_bDisposed = false;
            m_ReaderPars = new List<ReaderPar>();
        }

        private void _Tidy()
        {
            if (!m_bDisposed)
            {
                // Set before release so only the first call drops the cache and runs _TidyNative.
                m_bDisposed = true;
                IDisposable disposable = m_ReaderPars as IDisposable;
                if (disposable != null)
                {
                    disposable.Dispose();
                }
                m_ReaderPars = null;

                _TidyNative();
            }
        }
        #endregion

        #region public methods

        public virtual IEnumerator GetEnumeratorIEnumerator()
        {
           return GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
           return GetEnumeratorIEnumerator();
        }

        /// <summary>
        /// Returns a new cursor on each call; the non-generic path reaches it through
        /// GetEnumeratorIEnumerator.
        /// </summary>
        public virtual IEnumerator<ReaderPar> GetEnumerator()
        {
            return new Enumerator(this);
        }

        public void set_Property(string name, object value)
        {
        }

        public object get_Property(String name)
        {
            if (name == "version")
            {
                return 1;
            }

            return null;
        }

        public unsafe int Count
        {
            get
            {
                CAEReaderPars* pReaderPars = m_pReaderPars;
                if (pReaderPars == null)
                {
                   throw new System.ApplicationException("Invalid Reader Parameters");
                }

                // Read from the native bounds each time, not from the managed cache.
                return (*(int*)((byte*)pReaderPars + 24) - *(int*)((byte*)pReaderPars + 20)) >> 3;
            }
        }

       public unsafe ReaderPar this[int index]
        {
            get
            {
                CAEReaderPars* pReaderPars = m_pReaderPars;
                if (pReaderPars == null)
                {
                   throw new System.ApplicationException("Invalid Reader Parameters");
                }

                int Size = (*(int*)((byte*)pReaderPars + 24) - *(int*)((byte*)pReaderPars + 20)) >> 3;
                
                ReaderPar localReaderPar;
                
                // The accepted range is 0 to Count-1; any other index throws ApplicationException.
                if (index >= 0 && index < Size)
                {
                    localReaderPar = m_ReaderPars[index];

                    // A cached null means no wrapper exists yet: one is made from the pointer held
                    // 4 bytes into the element and stored, so repeated reads return the same
                    // object.
                    if (localReaderPar == null)
                    {
                        localReaderPar = new ReaderPar(*(CAEReaderPar**)((byte*)Native.ReaderParVectorAt((ReaderParVector*)((byte*)m_pReaderPars + 8), (uint)index) + 4));
                        m_ReaderPars[index] = localReaderPar;
                    }
                    
                    return localReaderPar;
                }
                else
                {
                    throw new System.ApplicationException("Invalid index");
                } 
                

            }

            set{
                
                CAEReaderPars* pReaderPars = m_pReaderPars;
                if (pReaderPars == null)
                {
                   throw new System.ApplicationException("Invalid Reader Parameters");
                }

                int Size = (*(int*)((byte*)pReaderPars + 24) - *(int*)((byte*)pReaderPars + 20)) >> 3;
                
                if (index < 0 || index >= Size)
                {
                    throw new System.ApplicationException("Invalid index");   
                }
                
                CAEReaderPar* pReaderPar = ReaderPar.ToNative(value);
                ReaderParVector* pVector = (ReaderParVector*)((byte*)m_pReaderPars + 8);

                // Second bound check, against the vector's own start and end at offsets 12 and 16
                // of the vector at offset 8, the same fields Count reads; on failure the native
                // invalid-parameter handler is called.
                if ((uint)index >= (uint)((*(int*)((byte*)pVector + 16) - *(int*)((byte*)pVector + 12)) >> 3))
                {
                    Native._invalid_parameter_noinfo();
                }
                
                // Writes into the element at start + index*8, then replaces the cached wrapper
                // with the assigned one.
                Native.AssignReaderPar(*(byte**)((byte*)pVector + 12) + index * 8, pReaderPar);

                m_ReaderPars[index] = value;
            }
        }
        #endregion

        #region public methods

        public unsafe void Clear()
        {
            CAEReaderPars* pReaderPars = m_pReaderPars;
            
            if (pReaderPars == null)
            {
                throw new System.ApplicationException("Invalid Reader Parameters - unmanaged");
            }

            if (m_ReaderPars == null)
            {
                throw new System.ApplicationException("Invalid Reader Parameters - managed");
            }

            // Native elements are cleared first and then the cache, leaving both empty; a null on
            // either side throws before anything is cleared.
            Native.ClearReaderParVector((ReaderParVector*)((byte*)pReaderPars + 8));
            m_ReaderPars.Clear();
        }
        #endregion

        #region private / protected methods

        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                _Tidy();
            }
            else
            {
                _TidyNative();
            }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Walks the container through Count and its indexer, so elements are created lazily and
        /// the count is checked again on each MoveNext.
        /// </summary>
        private class Enumerator : IEnumerator<ReaderPar>
        {
            private ReaderPars m_ReaderPars;
            private int m_iIndex;

            public Enumerator(ReaderPars readerPars)
            {
                m_ReaderPars = readerPars;
                // Starts before the first element; reading Current at this point passes -1 to the
                // indexer, which throws ApplicationException.
                m_iIndex = -1;
            }

            private void _Tidy()
            {
            }

            public virtual bool MoveNext()
            {
                int iIndex = m_iIndex + 1;
                // Stops when the next index reaches Count, keeping the last valid position.
                if (iIndex < m_ReaderPars.Count)
                {
                    m_iIndex = iIndex;
                    return true;
                }

                return false;
            }

            public virtual void Reset()
            {
                return;
            }

            public virtual ReaderPar Current
            {
                get
                {
                    return m_ReaderPars[m_iIndex];
                }
            }

            object IEnumerator.Current
            {
                get
                {
                    return m_ReaderPars[m_iIndex];
                }
            }

            protected virtual void Dispose(bool disposing)
            {
                if (disposing)
                {
                    _Tidy();
                }

            }

            public void Dispose()
            {
                Dispose(true);
                GC.SuppressFinalize(this);
            }
        }//class

        #endregion
    }
}
