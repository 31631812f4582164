/*
 * Orders Line objects by ascending Bottom, breaking ties so that lines with more fields sort
 * first.
 */
using System;
using System.Linq;

namespace DContextEngine
{
    class CompLines : ICompFunc<Line>
    {
        public int Compare(Line x, Line y)
        {
            if (x.Bottom < y.Bottom)
                return -1;
            else if (x.Bottom > y.Bottom)
                return 1;

            else if (x.fields.Count > y.fields.Count)
                return -1;
            else if (x.fields.Count < y.fields.Count)
                return 1;
            else
                return 0;
        }
    }
}
