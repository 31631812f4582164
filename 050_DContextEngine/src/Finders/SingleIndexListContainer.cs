using System.Collections.Generic;

namespace DContextEngine.Finders
{
    /// <summary>
    /// Veranschaulichung der Hierarchie:
    /// - SingleIndexListContainer: Liste mit mehreren Altersstrukturen (Hauptliste)
    /// - SingleIndexList: Liste mit mehreren Einzelloesungen einer Altersstruktur (Drei-Einzelloesungen-Liste)
    /// - IntIndexList: Liste mit <idx, lim>-Paaren (beschreibt eine Einzelloesung)
    /// - int: Geometrischer Index (Stelle im Searchfield) bzw. Erkenngunsgrad (dann mit dem Limit im IntIndexList kombiniert)
    /// </summary>
    class SingleIndexListContainer : List<SingleIndexList>
    {
        /// <summary>
        /// Flattens every candidate list into one dot-separated text: each entry starts with
        /// "SIL.", each inner list with "IIL", then ".n" per number. Example: one entry holding
        /// [3,7] gives "SIL.IIL.3.7".
        /// </summary>
        public override string ToString()
        {
            string _str = "";
            foreach (SingleIndexList a in this)
            {
                _str += "SIL.";

                // A null entry prints ".null" instead of throwing, so the text also shows holes in
                // the list.
                if (a == null)
                    _str += ".null";
                else
                {

                    foreach (IntIndexList b in a)
                    {
                        _str += "IIL";

                        if (b == null)
                            _str += ".null";
                        else
                        {

                            foreach (int i in b)
                                _str += "." + i;
                        }
                    }
                }
            }
            return _str;
        }
    }

}
