/*
 * Managed wrappers over native preprocessing parameter objects and over a native vector of them.
 * PreprocessingPar either adopts an existing native object through its internal constructor, or
 * allocates a new one and validates a preprocessing method and a name. PreprocessingPars exposes
 * the native vector as an indexable, enumerable collection and keeps a managed list of wrappers in
 * step with the native element range. That list is filled lazily on first read, replaced on
 * assignment, and emptied together with the native elements by Clear. Both types release their
 * managed members first and then free native state through _TidyNative.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using BRAROZO.X4D.RecoParameters;
using std;

namespace BRAROZO.X4D.AnalyzeEvents
{
    public enum ImagePreprocessing
    {
        None = 0,
        Default = 1
    }
    
    public unsafe partial class PreprocessingPar : IDisposable
    {
        #region import

        /// <summary>
        /// Adopts a native object owned elsewhere, such as a vector element handed out by the
        /// PreprocessingPars indexer, and adds one to the int at offset 24 just as the allocating
        /// constructor does.
        /// </summary>
        internal PreprocessingPar(CAEPreprocessingPar* pPreprocessingPar)
        {
            m_pPreprocessingPar = pPreprocessingPar;
            *(int*)((byte*)m_pPreprocessingPar + 24) += 1;

            m_bDisposed = false;
            m_IPreprocessingPar = null;
        }

        /// <summary>
        /// Returns the stored pointer with no null or disposal check; a null argument throws
        /// NullReferenceException when the field is read.
        /// </summary>
        internal static unsafe CAEPreprocessingPar* ToNative(PreprocessingPar PreprocessingPar) 
        {
            return PreprocessingPar.m_pPreprocessingPar;
        }

        private unsafe CAEPreprocessingPar* m_pPreprocessingPar;
        private bool m_bDisposed;
        /// <summary>
        /// Engine-side parameters produced by RecoParameters for the chosen method; disposed in
        /// _Tidy when the object implements IDisposable.
        /// </summary>
        private IPreprocessingPar m_IPreprocessingPar;

        #endregion

        #region constructors and destructors

        public unsafe PreprocessingPar(string Name, Preprocessing preprocessingMethod)
        {
            // Allocates 60 bytes and constructs in place; a throwing construction deletes the
            // block and rethrows, so no half-built native object is kept.
            CAEPreprocessingPar* pPreprocessingPar = (CAEPreprocessingPar*)Native.@new(60u);
            try
            {
                if (pPreprocessingPar != null)
                {
                    m_pPreprocessingPar = Native.ConstructPreprocessingPar(pPreprocessingPar);
                }
                else
                {
                    m_pPreprocessingPar = null;
                }
            }
            catch
            {
                Native.delete(pPreprocessingPar);
                throw;
            }

            *(int*)((byte*)m_pPreprocessingPar + 24) += 1;

            m_bDisposed = false;
            
            RecoParameters.RecoParameters rp = new RecoParameters.RecoParameters();
            if (rp == null)
            {
                throw new System.ApplicationException("Failed to create Reco Parameters");
            }

            // Validation runs in a fixed order, preprocessing parameters first and then the name,
            // so a failed method is reported before an empty name.
            IPreprocessingPar preprocessingPar = RecoParameters.RecoParameters.CreatePreprocessingPar(preprocessingMethod);
            m_IPreprocessingPar = preprocessingPar;
            if (preprocessingPar == null )
            {
                throw new System.ApplicationException("Failed to create Preprocessing Parameters");
            }

            // Only null and "" are rejected here; a whitespace-only name such as "   " passes and
            // is trimmed to "" below.
            if (string.IsNullOrEmpty(Name))
            {
                throw new System.ApplicationException("Name must not be empty");
            }
           
            // Trims leading and then trailing whitespace, so "  Deskew  " is stored as "Deskew".
            string InName = Name.TrimStart();
            InName = InName.TrimEnd();
            this.Name = InName;
        }

        private void _Tidy()
        {
            if (!m_bDisposed)
            {
                // Set first so repeated disposal does nothing; the engine parameters are released
                // before the native object.
                m_bDisposed = true;
                IDisposable disposable = m_IPreprocessingPar as IDisposable;
                if (disposable != null)
                {
                    disposable.Dispose();
                }
                m_IPreprocessingPar = null;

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
            // Only the exact string "version" returns the boxed int 1; all other names return
            // null, and set_Property ignores its input.
            if (name == "version")
            {
                return 1;
            }

            return null;
        }

        #endregion

        #region protected methods

        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                _Tidy();
            }
            else
            {
                // Not disposing: only native state is released and the managed engine parameters
                // are not touched.
                _TidyNative();
            }

        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        #endregion
    }

    public unsafe partial class PreprocessingPars: IDisposable, IEnumerable
    {
        #region import

        /// <summary>
        /// Wraps an existing native container and pre-fills the wrapper cache with one null per
        /// native element, so the indexer can address any valid position and create wrappers on
        /// demand.
        /// </summary>
        internal PreprocessingPars(CAEPreprocessingPars* pPreprocessingPars)
        {
            m_pPreprocessingPars = pPreprocessingPars;
            *(int*)((byte*)m_pPreprocessingPars + 4) += 1;

            m_bDisposed = false;

            // Element count is the int at offset 24 minus the int at offset 20, shifted right by 3
            // because each element takes 8 bytes; a difference of 40 gives 5. These are the
            // vector's bounds at offsets 12 and 16 from its start at offset 8, which the indexer
            // setter also checks.
            int Size = (*(int*)((byte*)m_pPreprocessingPars + 24) - *(int*)((byte*)m_pPreprocessingPars + 20)) >> 3;

            m_PreprocessingPars = new List<PreprocessingPar>(Size);

            // The loop runs only for a positive size; a count of zero leaves the list empty.
            if (0 < Size)
            {
                int Cnt = Size;
                do
                {
                    m_PreprocessingPars.Add(null);
                    --Cnt;
                } while (Cnt > 0); 
            }
        }
        
        internal static unsafe CAEPreprocessingPars* ToNative(PreprocessingPars PreprocessingPars)
        {
            return PreprocessingPars.m_pPreprocessingPars;
        }

        private unsafe CAEPreprocessingPars* m_pPreprocessingPars;
        private bool m_bDisposed;
        private List<PreprocessingPar> m_PreprocessingPars;
        #endregion

        #region constructors and destructors

        public unsafe PreprocessingPars()
        {
            // Allocates 52 bytes and constructs an empty container in place, deleting the block
            // and rethrowing if construction throws; the wrapper cache starts empty.
            CAEPreprocessingPars* pPreprocessingPars = (CAEPreprocessingPars*)Native.@new(52u);
            try
            {
                if (pPreprocessingPars != null)
                {
                    m_pPreprocessingPars = Native.ConstructPreprocessingPars(pPreprocessingPars);
                }
                else
                {
                    m_pPreprocessingPars = null;
                }
            }
            catch
            {
                Native.delete(pPreprocessingPars);
                throw;
            }

            *(int*)((byte*)m_pPreprocessingPars + 4) += 1;

            m_bDisposed = false;
            m_PreprocessingPars = new List<PreprocessingPar>();
        }

        private void _Tidy()
        {
            if (!m_bDisposed)
            {
                // Set before releasing anything, so only the first call drops the wrapper cache
                // and runs _TidyNative.
                m_bDisposed = true;
                IDisposable disposable = m_PreprocessingPars as IDisposable;
                if (disposable != null)
                {
                    disposable.Dispose();
                }
                m_PreprocessingPars = null;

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
            if (name == "version")
            {
                return 1;
            }

            return null;
        }

        public virtual IEnumerator GetEnumeratorIEnumerator()
        {
           return GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
           return GetEnumeratorIEnumerator();
        }

        /// <summary>
        /// Each call returns a fresh cursor placed before the first element; the non-generic
        /// GetEnumerator reaches here through GetEnumeratorIEnumerator.
        /// </summary>
        public virtual IEnumerator<PreprocessingPar> GetEnumerator()
        {
            return new Enumerator(this);
        }
        #endregion
        
        #region public properties

        public unsafe int Count
        {
            get
            {
                // Count is read from the native bounds on every call, so it follows native changes
                // rather than the managed list length.
                CAEPreprocessingPars* pPreprocessingPars = m_pPreprocessingPars;
                if (pPreprocessingPars == null)
                {
                   throw new System.ApplicationException("Invalid Preprocessing Parameters");
                }

                return (*(int*)((byte*)pPreprocessingPars + 24) - *(int*)((byte*)pPreprocessingPars + 20)) >> 3;
            }
        }

       public unsafe PreprocessingPar this[int index]
        {
            get
            {
                CAEPreprocessingPars* pPreprocessingPars = m_pPreprocessingPars;
                if (pPreprocessingPars == null)
                {
                   throw new System.ApplicationException("Invalid Preprocessing Parameters");
                }

                int Size = (*(int*)((byte*)pPreprocessingPars + 24) - *(int*)((byte*)pPreprocessingPars + 20)) >> 3;
                
                PreprocessingPar localPreprocessingPar;
                
                // Valid positions are 0 to Size-1; any other index throws ApplicationException
                // rather than ArgumentOutOfRangeException.
                if (index >= 0 && index < Size)
                {
                    localPreprocessingPar = m_PreprocessingPars[index];

                    // The first read of a position builds a wrapper from the native pointer stored
                    // 4 bytes into the 8-byte element and caches it, so later reads return the
                    // same instance.
                    if (localPreprocessingPar == null)
                    {
                        localPreprocessingPar = new PreprocessingPar(*(CAEPreprocessingPar**)((byte*)Native.PreprocessingParVectorAt((PreprocessingParVector*)((byte*)m_pPreprocessingPars + 8), (uint)index) + 4));
                        m_PreprocessingPars[index] = localPreprocessingPar;
                    }
                    
                    return localPreprocessingPar;
                }
                else
                {
                    throw new System.ApplicationException("Invalid index");
                } 
                

            }

            set{
                
                CAEPreprocessingPars* pPreprocessingPars = m_pPreprocessingPars;

                if (pPreprocessingPars == null)
                {
                    throw new System.ApplicationException("Invalid Preprocessing Parameters");
                }

                // The setter checks the index twice: first against the container's count, then
                // against the vector's own bounds, before writing into the element at index*8.
                int Size = (*(int*)((byte*)pPreprocessingPars + 24) - *(int*)((byte*)pPreprocessingPars + 20)) >> 3;

                if (index < 0 || index >= Size)
                {
                    throw new System.ApplicationException("Invalid index");   
                }
                
                CAEPreprocessingPar* pPreprocessingPar = PreprocessingPar.ToNative(value);
                PreprocessingParVector* pVector = (PreprocessingParVector*)((byte*)m_pPreprocessingPars + 8);

                if ((uint)index >= (uint)((*(int*)((byte*)pVector + 16) - *(int*)((byte*)pVector + 12)) >> 3))
                {
                    Native._invalid_parameter_noinfo();
                }
                
                // The native assignment writes the new object into the slot at start + index*8;
                // only afterwards is the managed cache updated, so a throwing native call leaves
                // the old wrapper cached.
                Native.AssignPreprocessingPar(*(byte**)((byte*)pVector + 12) + index * 8, pPreprocessingPar);

                m_PreprocessingPars[index] = value;
            }
        }
        #endregion

        #region public methods

        public unsafe void Clear()
        {
            CAEPreprocessingPars* pPreprocessingPars = m_pPreprocessingPars;

            if (pPreprocessingPars == null)
            {
                throw new System.ApplicationException("Invalid Preprocessing Parameters - unmanaged");
            }

            if (m_PreprocessingPars == null)
            {
                throw new System.ApplicationException("Invalid Preprocessing Parameters - managed");
            }

            // Native elements are cleared before the managed cache, so both end at zero length; if
            // either side is already null the call throws before anything is cleared.
            Native.ClearPreprocessingParVector((PreprocessingParVector*)((byte*)pPreprocessingPars + 8));

            m_PreprocessingPars.Clear();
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
                // Without disposing only _TidyNative runs, and the wrapper cache is left as it is.
                _TidyNative();
            }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Cursor that reads through the container's Count and indexer, so elements come from the
        /// lazily filled cache and the count is checked again on every step.
        /// </summary>
        private class Enumerator : IEnumerator<PreprocessingPar>
        {
            private PreprocessingPars m_PreprocessingPars;
            private int m_iIndex;

            public Enumerator(PreprocessingPars PreprocessingPars)
            {
                m_PreprocessingPars = PreprocessingPars;
                // Starts at -1 so the first MoveNext lands on 0; reading Current before that
                // passes -1 to the indexer, which throws ApplicationException.
                m_iIndex = -1;
            }

            private void _Tidy()
            {
            }

            public virtual bool MoveNext()
            {
                int iIndex = m_iIndex + 1;
                // Once the next index reaches Count, MoveNext returns false and keeps the last
                // position.
                if (iIndex < m_PreprocessingPars.Count)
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

            public virtual PreprocessingPar Current
            {
                get
                {
                    return m_PreprocessingPars[m_iIndex];
                }
            }

            object IEnumerator.Current
            {
                get
                {
                    return m_PreprocessingPars[m_iIndex];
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
