using BRAROZO.X4D.Imaging;
using BRAROZO.X4D.Imaging.Internal;

namespace BRAROZO.X4D.Imaging
{
    /// <summary>
    /// Report summarizing the results of a multipage file read/write
    /// </summary>
    public unsafe class MultipageReadWriteReport
    {
        /// <summary>
        /// Stays zero until set; the report never counts pages itself.
        /// </summary>
        private int m_InvalidPageCount;

        /// <summary>
        /// Number of pages that could not be read or written
        /// </summary>
        public int InvalidPageCount { get { return m_InvalidPageCount; } set { m_InvalidPageCount = value; } }
    }
}
