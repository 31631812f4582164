using System;
using System.Collections.Generic;
using System.Drawing;
using BRAROZO.X4D.CAT.Internal;
using FTB = BRAROZO.X4D.CAT.FreeTextBuilder;

namespace BRAROZO.X4D.CAT.FreeText
{
    /// <summary>
    /// Object-oriented representation of a single character in the
    /// <see cref="FreeText"/> object holding the information associated
    /// with the character.
    /// </summary>
    public class FuzzyChar
    {  
        /// <summary>
        /// Keeps the position of the <see cref="FuzzyChar"/>.
        /// </summary>
        internal int    _iChr;

        /// <summary>
        /// Keeps a reference to the <see cref="FreeText"/> object that owns
        /// the character.
        /// </summary>
        internal FreeText _oFreeText;


        /// <summary>
        /// Creates and initializes a <see cref="FuzzyChar"/> instance.
        /// Must not be called from user code!
        /// </summary>
        internal FuzzyChar(FreeText oFreeText, int iChr)
        {
            // Only the owner and index are kept. All data is read from the store when it is
            // accessed.
            _oFreeText = oFreeText;
            _iChr = iChr;
        }

        /// <summary>
        /// Values of <see cref="CharAlternatives"/>. Gets all alternatives of the
        /// current character from the internal object sending instances of 
        /// <see cref="CharAlternatives"/> back as a collection.
        /// </summary>
        private CharAlternativeCollection GetAlternatives()
        {
            _oFreeText.CheckDisposed("FuzzyChar.GetAlternatives()");
            List<CharAlternative> oAltList = new List<CharAlternative>();            
            // The list is sized to the current alternative count. A count of 0 yields an empty
            // collection.
            int iSize = this._oFtxt.FuzChrSize(_iChr);
            oAltList.Capacity = iSize;
	        for (int i = 0; i < iSize; i++)
	        {
                oAltList.Add(new CharAlternative(this, i));
	        }            
            return new CharAlternativeCollection(oAltList);
        }

        /// <summary>
        /// Returns the spectator <see cref="Segment"/> carrying information
        /// about the position where the current <see cref="FuzzyChar"/> lies on.
        /// </summary>
        internal Segment GetSegment()
        {
            _oFreeText.CheckDisposed("FuzzyChar.GetSegment()");
            int iBeg, iEnd;

            // The search covers characters from 0 up to and including this one. If no segment
            // begins there, an empty segment from 0 to 0 is returned.
            if (!_oFtxt.LastSegBeg(out iBeg, 0, _iChr + 1))
                return new Segment(_oFreeText, 0, 0, 0);

            // The end is searched from the found segment start, up to and including this
            // character.
            _oFtxt.LastSegEnd(out iEnd, iBeg, _iChr + 1);
            
            return new Segment(_oFreeText, iBeg, iEnd, 0);
        }

        /// <summary>
        /// Returns an <see cref="BRAROZO.X4D.CAT.Box"/> object representing the
        /// bounding rectangle carried by the current <see cref="FuzzyChar"/>.
        /// </summary>
        internal Box GetBox()
        {
            // After disposal an empty Box is returned instead of throwing, unlike GetAlternatives,
            // which checks for disposal.
            if (_oFreeText.Disposed)
            {
                return new Box();
            }
            return this._oFtxt.ChrBox(_iChr); 
        }

        /// <summary>
        /// Number of alternatives for the current character.
        /// </summary>
        internal int AltCount()
        {
            // After disposal the count is reported as 0.
            if (_oFreeText.Disposed)
            {
                return 0;
            }
            return this._oFtxt.FuzChrSize(_iChr);
        }

        /// <summary>
        /// Instantiates an <see cref="FreeTextBuilder.FuzzyChar"/> instance reflecting the
        /// current <see cref="FuzzyChar"/> and sends it back.
        /// </summary>
        internal FTB.FuzzyChar MakeAbstract()
        {
            FTB.FuzzyChar oFuzzyChar = new FTB.FuzzyChar();
            oFuzzyChar.BoundingBox = this.BoundingBox;
            oFuzzyChar.IsRejected = this.IsRejected;
            // Alternatives are copied into new builder objects, keeping their value and confidence
            // in rank order.
            oFuzzyChar.Alternatives = new List<FTB.CharAlternative>();
            foreach (CharAlternative oAlternative in this.Alternatives)
            {
                FTB.CharAlternative oAbstractAlt = new FTB.CharAlternative();
                oAbstractAlt.Value = oAlternative.Value;
                oAbstractAlt.Confidence = oAlternative.Confidence;
                oFuzzyChar.Alternatives.Add(oAbstractAlt);
            }
            return oFuzzyChar;
        }

        /// <summary>
        /// Values of property <see cref="IsRejected"/>. Returns true
        /// if the first alternative is rejected.
        /// </summary>
        private bool CheckRejected()
        {
            // After disposal a character is reported as not rejected.
            if (_oFreeText.Disposed)
            {
                return false;
            }
            else
            {
                return this._oFtxt.ChrRejected(this._iChr); 
            }
        }

        /// <summary>
        /// Returns <see cref="CharAlternative"/> with the requested index.
        /// </summary>
        private CharAlternative GetAlt(int iAlt)
        {
            // No range check is made here, so the index is not validated against AltCount.
            return (new CharAlternative(this, iAlt));
        }

        /// <summary>
        /// Returns the first alternative in the current character.
        /// </summary>
        private CharAlternative FirstAlt { get { return GetAlt(0); } }

        /// <summary>
        /// Implements the virtual <see cref="ToString"/> method. If 
        /// the paramater is true, returns the first alternative.
        /// Returns the reject symbol on rejected characters.
        /// </summary>
        internal string ToString(bool bBest)
        {
            // The flag is read the opposite way to its name: false gives Value, which shows the
            // reject symbol for rejected characters, and true gives the first alternative even
            // when the character is rejected.
            if (!bBest)
            {
                return this.Value;
            }
            else
            {
                return this.ToString();
            }
        }


        /// <summary>
        /// Reference to the <see cref="Ftxt"/> object in the <see cref="FreeText"/>
        /// class.
        /// </summary>
        internal Ftxt _oFtxt
        {
            get
            {
                return _oFreeText._oFtxt;
            }
        } 
        
        /// <summary>
        /// Position of the current <see cref="FuzzyChar"/>.
        /// </summary>
        public int CharIndex
        {
            get
            {
                return _iChr;
            }
        }

        /// <summary>
        /// <see cref="Page"/> where the current <see cref="FuzzyChar"/> lies on.
        /// </summary>
        public int PageIndex 
        {
            get
            {
                // The page index is derived from the character position on every read.
                return _oFreeText.GetPageIndex(_iChr);
            }
        }

        /// <summary>
        /// <see cref="Line"/> where the current <see cref="FuzzyChar"/> lies on.
        /// </summary>
        public int LineIndex 
        {
            get
            {
                return _oFreeText.GetLineIndex(_iChr);
            }
        }                               
        
        /// <summary>
        /// The bounding <see cref="System.Drawing.Rectangle"/> of the current
        /// <see cref="FuzzyChar"/>.
        /// </summary>
        public Rectangle BoundingBox { get { return GetBox().Rectangle; } }

        /// <summary>
        /// Returns true if this <see cref="FuzzyChar"/> stands for
        /// a rejected character.
        /// </summary>
        public bool IsRejected { get { return CheckRejected(); } }

        /// <summary>
        /// <see cref="CharAlternatives"/> of the current <see cref="FuzzyChar"/>.
        /// </summary>
        public CharAlternativeCollection Alternatives { get { return GetAlternatives(); } }

        /// <summary>
        /// Returns the best candidate character if the character
        /// is not rejected; returns the reject symbol otherwise.
        /// </summary>
        public string Value { get { return IsRejected? FreeText.RejectSymbol : this.FirstAlt.Value; } }

        /// <summary>
        /// Overridden virtual <see cref="ToString"/> method.
        /// </summary>
        public override string ToString() { return this.FirstAlt.Value; } 

        /// <summary>
        /// Instance of <see cref="Page"/> class this <see cref="FuzzyChar"/> lies on.
        /// </summary>
        public Page Page
        { 
            get { return _oFreeText.GetPage(this.PageIndex); }
        }

        /// <summary>
        /// Instance of <see cref="Line"/> class this <see cref="FuzzyChar"/> lies on.
        /// </summary>
        public Line Line
        { 
            get { return _oFreeText.GetLine(this.LineIndex); }
        }

        /// <summary>
        /// Instance of <see cref="Segment"/> class where this <see cref="FuzzyChar"/> lies on.
        /// </summary>
        public Segment Segment
        { 
            // A new Segment is built on each read, with local index 0.
            get { return GetSegment(); }
        }

        /// <summary>
        /// User tag. Can be attached to a <see cref="FuzzyChar"/> instance in order to carry
        /// arbitrary information to debug or run time.
        /// </summary>
        public object UserTag { get; set; }

        /// <summary>
        /// An instance of <see cref="FreeTextBuilder.FuzzyChar"/> corresponding to
        /// the current <see cref="FuzzyChar.Value"/>.
        /// </summary>
        public FTB.FuzzyChar AbstractFuzzyChar { get { return MakeAbstract(); } }
    }
}
