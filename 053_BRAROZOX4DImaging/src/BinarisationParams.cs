using BRAROZO.X4D.Imaging;
using BRAROZO.X4D.Imaging.Internal;

namespace BRAROZO.X4D.Imaging
{
    /// <summary>
    /// Parameter structure for local thresholding
    /// </summary>
    public class BinarisationParams
    {
        private int m_WindowWidth;
        private double m_RelThreshold;
        private int m_WhiteValue;
        private int m_BlackValue;
        private bool m_DeleteSingleBits;


        /// <summary>
        /// Initialize
        /// </summary>
        public BinarisationParams()
        {
            Reset();
        }

        /// <summary>
        /// Reset to default values
        /// </summary>
        public void Reset()
        {
            m_WindowWidth     = 0;
            m_RelThreshold    = 0;
            m_WhiteValue      = 0;
            m_BlackValue      = 0;
            m_DeleteSingleBits= true;
        }

        /// <summary>
        /// Size of window for local thresholding
        /// </summary>
        public int WindowWidth  { get { return m_WindowWidth;  } set { m_WindowWidth  = value; } }
        /// <summary>
        /// Relative threshold
        /// </summary>
        public double RelThreshold { get { return m_RelThreshold; } set { m_RelThreshold = value; } }
        /// <summary>
        /// Value of white pixel
        /// </summary>
        public int WhiteValue { get { return m_WhiteValue; } set { m_WhiteValue = value; } }
        /// <summary>
        /// Value of black pixel
        /// </summary>
        public int BlackValue { get { return m_BlackValue; } set { m_BlackValue = value; } }
        /// <summary>
        /// Whether single bits should be deleted
        /// </summary>
        public bool DeleteSingleBits { get { return m_DeleteSingleBits; } set { m_DeleteSingleBits = value; } }
    }
}
