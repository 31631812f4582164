/*
 * Holds a JPEG quality setting that starts at DefaultQuality, 75, and is reset to it.
 */
using System.Runtime.ExceptionServices;

namespace BRAROZO.X4D.Imaging
{
    public class JpegParams
    {
        public JpegParams()
        {
            m_Quality = DefaultQuality;
        }
        public void Reset()
        {
            m_Quality = DefaultQuality;
        }
        public int Quality
        {
            get
            {
                return m_Quality;
            }
            set
            {
                // Any int is stored; no range is enforced here.
                m_Quality = value;
            }
        }

        public static int DefaultQuality
        {
            get
            {
                return 75;
            }
        }
        // Data members:
        private int m_Quality;
    }

}
