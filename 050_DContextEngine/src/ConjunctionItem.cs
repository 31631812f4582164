/*
 * Holds matching criteria, one column per item, and groups them under a classifier prefix. Every
 * value is fixed when the item is built and is read back only through getters. The deviation text
 * is turned into numbers only when MaxDeviation or MaxDeviationRate is read.
 */
using System;
using System.Collections.Generic;

namespace DContextEngine
{
    /// <summary>
    /// Read-only record of one column criterion: the regular expression, the negation flag, the
    /// character sets and the border flags.
    /// </summary>
    class ConjunctionItem
    {
        private String Name = "";
        private bool Negate = false;
        private String _RegExp = "";
        private String _LeadingChars = "";
        private String _IgnoredChars = "";
        private bool _IgnoreLeftBorders = false;
        private bool _IgnoreRightBorders = false;
        private String _Deviation = "";

        public ConjunctionItem(String Column, bool Negated, String RegExp2Check, String Deviation, String LeadingCharacters, String IgnoredCharacters, bool IgnoreLeftBorders, bool IgnoreRightBorders)
        {
            Name = Column;
            Negate = Negated;
            _RegExp = RegExp2Check;
            _LeadingChars = LeadingCharacters;
            _IgnoredChars = IgnoredCharacters;
            _IgnoreLeftBorders = IgnoreLeftBorders;
            _IgnoreRightBorders = IgnoreRightBorders;
            _Deviation = Deviation;
        }

        public String Column
        {
            get { return Name; }
        }

        public bool Negated
        {
            get { return Negate; }
        }

        public String RegExp
        {
            get { return _RegExp; }
        }

        public String LeadingChars
        {
            get { return _LeadingChars; }
        }

        public String IgnoredChars
        {
            get { return _IgnoredChars; }
        }

        public bool IgnoreLeftBorders
        {
            get { return _IgnoreLeftBorders; }
        }

        public bool IgnoreRightBorders
        {
            get { return _IgnoreRightBorders; }
        }

        /// <summary>
        /// Integer part of the deviation text, parsed with the invariant culture. Empty or
        /// unparsable text gives 0. For example, "3.25" gives 3 and "-1.5" gives -1.
        /// </summary>
        public int MaxDeviation
        {
            get
            {
                if (_Deviation.Length == 0) return 0;
                double d;
                if (!double.TryParse(_Deviation, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out d)) return 0;
                d = Math.Truncate(d);
                return Convert.ToInt32(d);
            }
        }

        /// <summary>
        /// Fractional part of the deviation, times 100, rounded to the nearest even integer by
        /// Convert.ToInt32. For example, "3.25" gives 25, "2.5" gives 50 and "-1.5" gives -50.
        /// Empty or unparsable text gives 0.
        /// </summary>
        public int MaxDeviationRate
        {
            get
            {
                if (_Deviation.Length == 0) return 0;
                double d;
                if (!double.TryParse(_Deviation, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out d)) return 0;
                double d1;
                d1 = Math.Truncate(d);
                d1 = d - d1;
                d1 = d1 * 100.0;
                return Convert.ToInt32(d1);
            }
        }

    }

    /// <summary>
    /// List of ConjunctionItem entries that share one classifier prefix, which is set in the
    /// constructor and cannot be changed.
    /// </summary>
    class Conjunctions : List<ConjunctionItem>
    {
        
        public String ClassifierPrefix
        {
            get { return _ClassifierPrefix; }
        }

        private String _ClassifierPrefix = "";
        public Conjunctions(String ClassifierPrefix)
        {
            _ClassifierPrefix = ClassifierPrefix;
        }
    }

}
