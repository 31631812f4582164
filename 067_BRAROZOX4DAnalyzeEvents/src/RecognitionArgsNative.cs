/*
 * Wraps native page-recognition arguments, reader parameters and preprocessing parameters. Each
 * class holds a pointer to its native object and calls Native for every read, write and release.
 * The getters create a child wrapper on first read from the native child pointer and cache it in a
 * field, so later reads return the same wrapper. Each _TidyNative releases its native object and
 * nulls the pointer, so a second call does nothing. After that, the getters and
 * Serialize/Deserialize throw ApplicationException. Deserialize rewrites the native args in place,
 * so it first drops the cached ReaderPars wrapper, and the next read wraps the rewritten args
 * again.
 */
using System;
using BRAROZO.X4D.RecoParameters;
using std;

// The halves of the recognition-argument wrappers that release, expose and (de)serialize the native args.
namespace BRAROZO.X4D.AnalyzeEvents
{
    public unsafe partial class PageRecognitionArgs
    {
        /// <summary>
        /// Built on first read from the reader list inside the native args; later reads return the
        /// cached wrapper until Deserialize clears it.
        /// </summary>
        public ReaderPars ReaderPars
        {
            get
            {
                if (m_pPageRecognitionArgs == null)
                {
                    throw new System.ApplicationException("Invalid Page Recognition Arguments");
                }
                if (m_ReaderPars == null)
                {
                    m_ReaderPars = new ReaderPars(Native.GetReaderPars(m_pPageRecognitionArgs));
                }
                return m_ReaderPars;
            }
        }

        public byte[] Serialize()
        {
            if (m_pPageRecognitionArgs == null)
            {
                throw new System.ApplicationException("Invalid Page Recognition Arguments");
            }
            return Native.SerializePageRecognitionArgs(m_pPageRecognitionArgs);
        }

        public void Deserialize(byte[] data)
        {
            if (m_pPageRecognitionArgs == null)
            {
                throw new System.ApplicationException("Invalid Page Recognition Arguments");
            }
            // The cached wrapper is disposed and cleared before the native data changes, so the
            // next ReaderPars read builds a fresh one.
            if (m_ReaderPars != null)
            {
                m_ReaderPars.Dispose();
                m_ReaderPars = null;
            }
            Native.DeserializePageRecognitionArgs(m_pPageRecognitionArgs, data);
        }

        /// <summary>
        /// Nulling the pointer after the release makes a repeat call do nothing and makes the
        /// getters and Serialize throw.
        /// </summary>
        private void _TidyNative()
        {
            if (m_pPageRecognitionArgs != null)
            {
                Native.ReleasePageRecognitionArgs(m_pPageRecognitionArgs);
                m_pPageRecognitionArgs = null;
            }
        }
    }

    public unsafe partial class ReaderPar
    {
        /// <summary>
        /// A reader with no preprocessing, or with one step named <paramref name="Name"/> whose
        /// method is the value of <paramref name="preprocessing"/>.
        /// </summary>
        public unsafe ReaderPar(string Name, ImagePreprocessing preprocessing)
        {
            // Allocates a raw native block, then runs the native constructor in it; a null
            // allocation leaves m_pReaderPar null.
            CAEReaderPar* pReaderPar = (CAEReaderPar*)Native.@new(52u);
            try
            {
                m_pReaderPar = pReaderPar != null ? Native.ConstructReaderPar(pReaderPar) : null;
            }
            catch
            {
                // If the native constructor throws, the raw block is freed here before the
                // exception goes on, since no field holds it yet.
                Native.delete(pReaderPar);
                throw;
            }

            *(int*)((byte*)m_pReaderPar + 24) += 1;
            m_bDisposed = false;
            m_IEnginePar = null;

            // With None, no step is added. Otherwise the enum cast keeps the numeric value, so the
            // step gets the Preprocessing member with the same number.
            if (preprocessing != ImagePreprocessing.None)
            {
                // The step wrapper lives only for the append and is disposed when the using block
                // ends.
                using (PreprocessingPar preprocessingPar = new PreprocessingPar(Name, (Preprocessing)preprocessing))
                {
                    Native.AppendPreprocessingPar(Native.GetPreprocessingPars(m_pReaderPar), PreprocessingPar.ToNative(preprocessingPar));
                }
            }
        }

        public PreprocessingPars PreprocessingPars
        {
            get
            {
                if (m_pReaderPar == null)
                {
                    throw new System.ApplicationException("Invalid Reader Parameter");
                }
                if (m_PreprocessingPars == null)
                {
                    m_PreprocessingPars = new PreprocessingPars(Native.GetPreprocessingPars(m_pReaderPar));
                }
                return m_PreprocessingPars;
            }
        }

        /// <summary>
        /// Disposes the cached step-list wrapper before releasing the reader itself, then nulls
        /// both so a repeat call does nothing.
        /// </summary>
        private void _TidyNative()
        {
            if (m_PreprocessingPars != null)
            {
                m_PreprocessingPars.Dispose();
                m_PreprocessingPars = null;
            }
            if (m_pReaderPar != null)
            {
                Native.ReleaseReaderPar(m_pReaderPar);
                m_pReaderPar = null;
            }
        }
    }

    public unsafe partial class ReaderPars
    {
        private void _TidyNative()
        {
            if (m_pReaderPars != null)
            {
                Native.ReleaseReaderPars(m_pReaderPars);
                m_pReaderPars = null;
            }
        }
    }

    public unsafe partial class PreprocessingPar
    {
        public string Name
        {
            get
            {
                if (m_pPreprocessingPar == null)
                {
                    throw new System.ApplicationException("Invalid Preprocessing Parameter");
                }
                return Native.GetPreprocessingParName(m_pPreprocessingPar);
            }
            // Private: sets the native name and also writes the native method taken from
            // m_IPreprocessingPar, so the two are set together.
            private set
            {
                Native.SetPreprocessingParName(m_pPreprocessingPar, value);
                Native.SetPreprocessingMethod(m_pPreprocessingPar, (int)m_IPreprocessingPar.Preprocessing);
            }
        }

        public Preprocessing Preprocessing
        {
            get
            {
                if (m_pPreprocessingPar == null)
                {
                    throw new System.ApplicationException("Invalid Preprocessing Parameter");
                }
                // The native method comes back as an int and is cast without a range check, so an
                // unknown number gives an unnamed Preprocessing value.
                return (Preprocessing)Native.GetPreprocessingMethod(m_pPreprocessingPar);
            }
        }

        private void _TidyNative()
        {
            if (m_pPreprocessingPar != null)
            {
                Native.ReleasePreprocessingPar(m_pPreprocessingPar);
                m_pPreprocessingPar = null;
            }
        }
    }

    public unsafe partial class PreprocessingPars
    {
        private void _TidyNative()
        {
            if (m_pPreprocessingPars != null)
            {
                Native.ReleasePreprocessingPars(m_pPreprocessingPars);
                m_pPreprocessingPars = null;
            }
        }
    }
}
