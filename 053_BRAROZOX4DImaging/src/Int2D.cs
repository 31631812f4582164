namespace BRAROZO.X4D.Imaging
{
    /// <summary>
    /// Value pair of integer coordinates; equality compares both X and Y, and the hash combines
    /// them so equal pairs hash alike.
    /// </summary>
    public struct Int2D
    {
        private int m_x;
        private int m_y;

        public Int2D( int x, int y )
        {
            m_x = x;
            m_y = y;
        }

        public int X { get { return m_x; } set { m_x = value; } }
        public int Y { get { return m_y; } set { m_y = value; } }

        public static bool operator ==( Int2D p1, Int2D p2 )
        {
            return (p1.m_x == p2.m_x) && (p1.m_y == p2.m_y);
        }

        public static bool operator !=( Int2D p1, Int2D p2 )
        {
            return !(p1 == p2);
        }

        public override int GetHashCode()
        {
            // Seed 17 and factor 23 mix both fields; for (1,2): (17*23+1)*23+2 = 9018.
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
