using System;
using System.Collections.Generic;
using System.Text;
using FTB = BRAROZO.X4D.CAT.FreeTextBuilder;

namespace BRAROZO.X4D.CAT.FreeText
{
    /// <summary>
    /// Object-oriented representation of a segment of <see cref="FuzzyChar"/>s 
    /// in the <see cref="FreeText"/> object. The <see cref="Segment"/> holds all
    /// information relevant to the segment it represents.
    /// </summary>
    public class Segment : SubText
    {
        /// <summary>
        /// Local (page-wise) index of the segment.
        /// </summary>
        internal int    _iLocIdx;

        /// <summary>
        /// Creates and initializes a <see cref="Segment"/> instance.
        /// Must not be called from user code!
        /// </summary>
        internal Segment(FreeText oFreeText, int iBeg, int iEnd, int iLocIdx)
            : base(oFreeText, iBeg, iEnd)
        {   
            // Beg and End are fixed by the caller. Callers building from a character pass 0 as the
            // local index, so Index is not always the segment's real position.
            _iLocIdx = iLocIdx;
        }

        /// <summary>
        /// List of values of the property FuzzyChars in the current segment.
        /// </summary>
        private FuzzyCharCollection GetChars()
        {
            // Capacity is set to Length in advance, because the loop adds one entry for each
            // character from CharIndex up to End.
            List<FuzzyChar> oCharList = new List<FuzzyChar>();
            oCharList.Capacity = this.Length;
            for (int i = this.CharIndex; i < this.End; ++i)
            {
                // Each FuzzyChar stores only its index, so its data is read on access.
                oCharList.Add(new FuzzyChar(_oFreeText, i));    
            }
            return new FuzzyCharCollection(oCharList);
        }

        /// <summary>
        /// Instantiated <see cref="FreeTextBuilder.FuzzyString"/>representing
        /// the current segment.
        /// </summary>
        private FTB.FuzzyString MakeAbstract()
        {
            FTB.FuzzyString oSegment = new FTB.FuzzyString();
            // The characters are converted in order, so the built string keeps the segment's
            // character order.
            foreach (FuzzyChar oChar in this.GetChars())
            {
                oSegment.Add(oChar.MakeAbstract());
            }
            return oSegment;
        }


        /// <summary>
        /// Index of the current segment in the page it lies on.
        /// </summary>
        public int Index { get { return _iLocIdx; } }

        /// <summary>
        /// A collection of <see cref="FuzzyChar"/> objects representing
        /// the current segment.
        /// </summary>
        public FuzzyCharCollection FuzzyChars { get { return GetChars(); } }

        /// <summary>
        /// Alternatives of the best candidate string.
        /// </summary>
        public System.Collections.ObjectModel.ReadOnlyCollection<string> Alternatives { get { return FuzzyChars.Alternatives; } }

        /// <summary>
        /// The <see cref="FreeText.Page"/> where the current segment lies on.
        /// </summary>
        public Page Page { get { return _oFreeText.GetPage(PageIndex); } }

        /// <summary>
        /// The <see cref="FreeText.Line"/> where the current segment lies on.
        /// </summary>
        public Line Line { get { return _oFreeText.GetLine(LineIndex); } }

        /// <summary>
        /// An instance of <see cref="BRAROZO.X4D.CAT.FreeTextBuilder.FuzzyString"/> reflecting
        /// the information kept in the current segment.
        /// </summary>
        public FTB.FuzzyString AbstractFuzzyString { get { return MakeAbstract(); } }
    }
}
