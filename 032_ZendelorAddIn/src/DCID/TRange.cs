/*
 * A plain value pair of doubles with public fields and matching properties; the constructor and
 * setters store values as given, so a Min above Max is accepted.
 */
using Interop = Zendelor.DCID.Interop;

namespace Zendelor.AddIn.DCID
{
    [System.Runtime.InteropServices.ComVisible(false)]
    public struct TRange
    {
        public double m_Min;
        public double m_Max;

        public TRange(double Min, double Max)
        {
            m_Min = Min;
            m_Max = Max;
        }

        public double Min
        {
            get { return m_Min; }
            set { m_Min = value; }
        }

        public double Max
        {
            get { return m_Max; }
            set { m_Max = value; }
        }
    }
}
