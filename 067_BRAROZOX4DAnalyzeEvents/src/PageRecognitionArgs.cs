/*
 * Wraps a natively allocated page recognition argument block for managed code. The public
 * constructor allocates and builds the native object in place. Disposal releases the held
 * ReaderPars wrapper and then hands native cleanup to _TidyNative. A property query for "version"
 * is the only one that returns a value.
 */
using System;
using std;

namespace BRAROZO.X4D.AnalyzeEvents
{
    public unsafe partial class PageRecognitionArgs : IDisposable
    {
        #region constructors and destructors
        
        public unsafe PageRecognitionArgs()
        {
            
            // Allocates 108 bytes natively and constructs the object in place; if construction
            // throws, the raw block is deleted and the exception rethrown, so a failed build keeps
            // nothing allocated.
            CAEPageRecognitionArgs* pPageRecognitionArgs = (CAEPageRecognitionArgs*)Native.@new(108u);

            try
            {
                if (pPageRecognitionArgs != null)
                {
                    m_pPageRecognitionArgs = Native.ConstructPageRecognitionArgs(pPageRecognitionArgs);
                }
                else
                {
                    m_pPageRecognitionArgs = null;
                }
            }
            catch
            {
                Native.delete(pPageRecognitionArgs);
                throw;
            }

            *(int*)((byte*)m_pPageRecognitionArgs + 24) += 1;
            m_bDisposed = false;
        }
        #endregion

        #region import

        private unsafe CAEPageRecognitionArgs* m_pPageRecognitionArgs;
        private bool m_bDisposed;
        /// <summary>
        /// Filled on first read of ReaderPars; released by _Tidy.
        /// </summary>
        private ReaderPars m_ReaderPars;
        #endregion

        #region private methods

        private void _Tidy()
        {
            if (!m_bDisposed)
            {
                // Set before anything is released so a second Dispose call skips everything below.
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

        public void set_Property(string name, object value)
        {
        }

        public object get_Property(String name)
        {
            // Ordinal, case-sensitive match: only "version" yields the boxed int 1; any other
            // name, null included, yields null.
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
                // Without disposing, only the native side is released; the managed ReaderPars
                // wrapper is left alone.
                _TidyNative();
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
}
