/*
 * Orders TextTable objects in descending goodlines, so tables with more goodlines sort first.
 */
using System;

namespace DContextEngine
{
    class CompTextTable : ICompFunc<TextTable>
    {
        public int Compare(TextTable x, TextTable y)
        {
            try
            {
                // The larger count returns -1 so it sorts earlier, so 7 goodlines precedes 4.
                if (x.goodlines > y.goodlines)
                    return -1;
                if (x.goodlines < y.goodlines)
                    return 1;
                return 0;

            }
            catch (Exception e)
            {

                string trace = e.StackTrace;
                 throw;
            }
        }
    }
}
