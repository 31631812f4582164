/*
 * Builds a recognition item for an amount and scores how well the recognised text agrees with the
 * item's value. The text is normalised for sign and whitespace, then compared by Levenshtein
 * distance with Value and with two forms of the internal format. The best ratio is kept as the
 * quality.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Drawing;

namespace DContextEngine.Finders
{
    class RecoAmount : RecoItemClass
    {
        public RecoAmount(string InternalFormat, string DBText, string RecoText, int PageNum, int LineNum, int Index, bool IsSegmentStart, bool IsSegmentEnd, Rectangle BoundingBox, int Row)
            : base(InternalFormat, DBText, RecoText, PageNum, LineNum, Index, IsSegmentStart, IsSegmentEnd, BoundingBox, Row, -1)
        {
            // A leading "+" is dropped and a trailing "-" is moved to the front, so "12,50-"
            // becomes "-12,50".
            string value = RecoText;
            if (value.StartsWith("+"))
                value = value.Remove(0, 1);
            else
                if (value.EndsWith("-"))
                    value = "-" + value.Substring(0, value.Length - 1);

            // Stays -1 when both Value and the cleaned text are empty.
            base._Quality = -1;

            int MaxLength = 0;

            while (value.Contains('\t'))
            {
                value = value.Replace("\t", "");
            }

            while (value.Contains(' '))
            {
                value = value.Replace(" ", "");
            }

            // The longer of the base Value and the cleaned text is used as the divisor.
            if (Value != null)
                MaxLength = Value.Length;

            if (value != null)
                MaxLength = Math.Max(MaxLength, value.Length);

            if (MaxLength == 0)
                return;

            double DMaxLength = MaxLength;

            // The score is (length minus distance) divided by length. For example, length 6 and
            // distance 1 give about 0.83.
            base._Quality = (DMaxLength - ContextGlobals.LevenshteinValue(Value, value)) / DMaxLength;

            // consider , and .
            InternalFormat = (InternalFormat ?? "").Replace('.', ',');
            // Also compares the internal format with "." turned into ",", and then both sides with
            // all separators removed. The highest of the three scores is kept.
            base._Quality = Math.Max(base._Quality, (DMaxLength - ContextGlobals.LevenshteinValue(InternalFormat, value)) / DMaxLength);

            // no THSD-SEP/DECML-SEP
            value = value.Replace(".", "").Replace(",", "");
            InternalFormat = InternalFormat.Replace(",", "");
            base._Quality = Math.Max(base._Quality, (DMaxLength - ContextGlobals.LevenshteinValue(InternalFormat, value)) / DMaxLength);
        }
    }
}
