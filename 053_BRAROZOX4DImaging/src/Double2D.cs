/*
 * Holds a pair of double coordinates as a mutable value type. Equality compares both components
 * exactly, and the hash combines both component hashes.
 */
namespace BRAROZO.X4D.Imaging
{
    public struct Double2D
    {
        private double m_x;
        private double m_y;

        public Double2D( double x, double y )
        {
            m_x = x;
            m_y = y;
        }

        public double X { get { return m_x; } set { m_x = value; } }
        public double Y { get { return m_y; } set { m_y = value; } }

        public static bool operator ==( Double2D p1, Double2D p2 )
        {
            // Uses double ==, so a point with a NaN component is never equal to itself, and 0.0
            // equals -0.0.
            return (p1.m_x == p2.m_x) && (p1.m_y == p2.m_y);
        }

        public static bool operator !=( Double2D p1, Double2D p2 )
        {
            return !(p1 == p2);
        }

        public override int GetHashCode()
        {
            // Starts at 17 and multiplies by 23 before adding each component hash, so swapped
            // points such as (1,2) and (2,1) usually hash differently.
            int hash = 17;
            hash = hash * 23 + m_x.GetHashCode();
            hash = hash * 23 + m_y.GetHashCode();
            return hash;
        }

        public override string ToString()
        {
            return "(" + m_x + "," + m_y + ")";
        }
    }
}
