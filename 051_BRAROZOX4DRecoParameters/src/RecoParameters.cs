using System;

namespace BRAROZO.X4D.RecoParameters
{
    /// <summary>Settings of one image preprocessing step handed to a recognition engine.</summary>
    public interface IPreprocessingPar
    {
        Preprocessing Preprocessing { get; }
    }

    /// <summary>Settings of one recognition engine.</summary>
    public interface IEnginePar
    {
    }

    /// <summary>Creates the parameter objects of the recognition engines.</summary>
    public class RecoParameters
    {
        public static IPreprocessingPar CreatePreprocessingPar(Preprocessing preprocessing)
        {
            return new PreprocessingPar(preprocessing);
        }

        private class PreprocessingPar : IPreprocessingPar
        {
            private readonly Preprocessing m_Preprocessing;

            public PreprocessingPar(Preprocessing preprocessing)
            {
                m_Preprocessing = preprocessing;
            }

            public Preprocessing Preprocessing
            {
                get { return m_Preprocessing; }
            }
        }
    }
}
