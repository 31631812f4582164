/*
 * Keeps a set of unordered character pairs that count as equal and answers whether two characters
 * match under that set. Each pair lives as a two-char string key in one Hashtable, smaller char
 * first, so (a,b) and (b,a) share one key. SetCharsEqual and SetCharsDifferent add or remove that
 * key, CharsAreEqual looks it up, and SetStdCharClasses adds a fixed list to whatever is already
 * stored. Matching is pair by pair and not chained: with '1'='l' and 'I'='l' stored, '1' and 'I'
 * still differ.
 */
namespace Zendelor.CAT.Database {
    using System.Collections;
	using Zendelor.CAT;

    // --------------------------------------------------------------------------
    // Data container for equality of chars e.g. (I = l), (C = K), ...
    // --------------------------------------------------------------------------
    public class CharClasses {
        //---------------------------------------------------------------------------
        // Helper
        //---------------------------------------------------------------------------
        string  _GetCharCharString(char char_1, char char_2) {
            // Identical chars give null, which _AreEqual reads as equal and _SetCharsEqual
            // ignores, so a pair of a char with itself is never stored.
            if (char_1 == char_2)
              return(null);
            // Swaps the chars so the key does not depend on argument order: ('l','1') and
            // ('1','l') both become "1l", since '1' sorts below 'l'.
            if (char_1 > char_2) {
                char ch = char_1; char_1 = char_2; char_2 = ch;
            }
            char[] achOtherChar = { char_1, char_2 };
            return (new string (achOtherChar));
        }

        void  _SetCharsEqual( char char_1, char char_2, bool equal ) {
            string  sOtherChar = _GetCharCharString(char_1, char_2);
            if (sOtherChar == null)
				return;
			// Hashtable.Add throws on an existing key, so the pair is added only when absent;
			// marking a stored pair equal again, or an absent pair different, changes nothing.
			if (_CharChar.ContainsKey (sOtherChar)) {
				if (!equal) _CharChar.Remove (sOtherChar);
			}
			else {
				// The stored value is an empty string and is never read; only the presence of the
				// key matters.
				if (equal) _CharChar.Add (sOtherChar, ""); 
			}
        }

        //---------------------------------------------------------------------------
        // Load / Clear / Inspect
        //---------------------------------------------------------------------------
        public void _Clear ( ) { _CharChar.Clear(); }

        public bool _AreEqual(char char_1, char char_2) {
            string  sOtherChar = _GetCharCharString(char_1, char_2);
            return ((sOtherChar == null) || _CharChar.ContainsKey (sOtherChar));
        }

        //---------------------------------------------------------------------------
        //  private fields
        //---------------------------------------------------------------------------
        Hashtable     _CharChar = new Hashtable(); // a HashSet of pairs of chars (codesets)
                                                    // which are interpreted as equal

        //---------------------------------------------------------------------------
        // Standard Equivalence Classes
        //---------------------------------------------------------------------------
        void _SetStdCharClasses() {
            // Adds these pairs on top of any already stored; call Clear first to get exactly this
            // set.
            SetCharsEqual('0','O');
            SetCharsEqual('1','l');
            SetCharsEqual('2','Z');
            SetCharsEqual('5','S');
            SetCharsEqual('g','q');
            SetCharsEqual('I','l');
            SetCharsEqual('o','O');
            SetCharsEqual('u','U');
            SetCharsEqual('v','V');
            SetCharsEqual('B','ß');
        }

        //---------------------------------------------------------------------------
        // Construction
        //---------------------------------------------------------------------------
        public void SetCharsEqual(char char_1, char char_2)
            { _SetCharsEqual (char_1, char_2, true); }

        public void SetCharsDifferent(char char_1, char char_2)
            { _SetCharsEqual (char_1, char_2, false); }

        public void SetStdCharClasses()
            { _SetStdCharClasses(); }

        public void Clear()
            { _Clear(); }

        //---------------------------------------------------------------------------
        // Inspection
        //---------------------------------------------------------------------------
        public bool CharsAreEqual(char char_1, char char_2)
            { return _AreEqual (char_1, char_2); }
    }
}
