/*
 * Models recognised text as positioned fields on lines and splits one field into two when its text
 * holds several values. A split point comes from regular-expression searches or a quantity-unit
 * check. Each part gets a share of the original box that matches its share of the characters. Line
 * keeps its fields together with a growable index table, so FieldCand can reach fields by
 * candidate position. FieldWeights loads counting weights from license parameters, and Reset must
 * run before its getters hold meaningful values.
 */
using System;
using System.Collections.Concurrent;
using System.Linq;
using Zendelor.DRID.Interop;
using Zendelor.DCID.Interop;

namespace DContextEngine
{
    /// <summary>
    /// Text box with coordinates, page, line number and several score slots. New instances start
    /// with MergedFields 1 and an empty RawAmountBuf.
    /// </summary>
    public class @field : IGenCloneable<@field>
    {
        public Int32 Top;
        public Int32 Bottom;
        public Int32 Left;
        public Int32 Right;
        public String value;
        public Int32 LineNo;
        public Int32 SheetIndex;
        public ESheetSide SheetSide;
        public int MergedFields;
        public string RawAmountBuf;
        public int Id;
        public int lIndex;
        public int posL;
        public string fvalue;
        public double CustomSearchQuality;
        public int CustomSearchRowId;
        public double KeyScoreP;
        public int KeyRowIdP;
        public double KeyDistP;
        public bool KeyIsRightP;
        public double KeyScoreN;
        public int KeyRowIdN;
        public double KeyDistN;
        public bool KeyIsRightN;
        /// <summary>
        /// Absolute value, so it stays positive even when Top and Bottom are stored the other way
        /// round.
        /// </summary>
        internal Int32 Height { get { return Math.Abs(Bottom - Top); } }

        public string PrepValue = null;

        public @field()
        {
            MergedFields = 1;
            RawAmountBuf = "";
        }

        /// <summary>
        /// Copies every public value except PrepValue, which stays null in the copy.
        /// </summary>
        public @field Clone()
        {
            @field r = new @field();
            r.Top = Top;
            r.Bottom = Bottom;
            r.Left = Left;
            r.Right = Right;
            r.value = value;
            r.LineNo = LineNo;
            r.SheetIndex = SheetIndex;
            r.SheetSide = SheetSide;
            r.CustomSearchQuality = CustomSearchQuality;
            r.CustomSearchRowId = CustomSearchRowId;
            r.MergedFields = MergedFields;
            r.KeyScoreP = KeyScoreP;
            r.KeyRowIdP = KeyRowIdP;
            r.KeyDistP = KeyDistP;
            r.KeyIsRightP = KeyIsRightP;
            r.KeyScoreN = KeyScoreN;
            r.KeyRowIdN = KeyRowIdN;
            r.KeyDistN = KeyDistN;
            r.KeyIsRightN = KeyIsRightN;
            r.RawAmountBuf = RawAmountBuf;
            r.Id = Id;
            r.lIndex = lIndex;
            r.posL = posL;
            r.fvalue = fvalue;
            return r;
        }

        /// <summary>
        /// Takes everything from f except the right edge and the key-score fields, which stay at
        /// their defaults. It then sets the value to nv and shrinks the box so that it ends at a
        /// proportional point measured from f.Left.
        /// </summary>
        public void AssignLeft(@field f, String nv)
        {
            try
            {
                this.Top = f.Top;
                this.Bottom = f.Bottom;
                this.Left = f.Left;
                this.CustomSearchQuality = f.CustomSearchQuality;
                this.LineNo = f.LineNo;
                this.SheetIndex = f.SheetIndex;
                this.SheetSide = f.SheetSide;
                this.CustomSearchRowId = f.CustomSearchRowId;
                this.MergedFields = f.MergedFields;
                this.RawAmountBuf = f.RawAmountBuf;
                this.Id = f.Id;
                this.lIndex = f.lIndex;
                this.posL = f.posL;
                this.fvalue = f.fvalue;

                this.value = nv;

                // Width is scaled by the share of characters taken by nv. Example: f.value of
                // 6 chars, nv of 2 chars, width 60 gives dfac 0.333, n = 20 and Right = Left + 20.
                // f.value must not be empty.
                Double dfac = (double)((double)this.value.Length) / (double)f.value.Length;
                int n = (int)(dfac * (f.Right - f.Left));
                this.Right = f.Left + n;
            }
            catch (Exception ex0)
            {
                String se0 = ex0.StackTrace;
                // Rethrows with "throw;" so the caller gets the original exception and stack
                // trace.
                throw;
            }
        }

        /// <summary>
        /// Mirror image of AssignLeft: it keeps f.Right, moves Left inward and also leaves the
        /// key-score fields at their defaults.
        /// </summary>
        public void AssignRight(@field f, String nv)
        {
            try
            {
                this.Top = f.Top;
                this.Bottom = f.Bottom;
                this.Right = f.Right;
                this.CustomSearchQuality = f.CustomSearchQuality;
                this.LineNo = f.LineNo;
                this.SheetIndex = f.SheetIndex;
                this.SheetSide = f.SheetSide;
                this.CustomSearchRowId = f.CustomSearchRowId;
                this.MergedFields = f.MergedFields;
                this.RawAmountBuf = f.RawAmountBuf;
                this.Id = f.Id;
                this.lIndex = f.lIndex;
                this.posL = f.posL;
                this.fvalue = f.fvalue;

                this.value = nv;

                // Scales by the share not taken by nv, moves Left and keeps f.Right. Example: 6
                // chars, nv of 4 chars, width 60 gives n = 20 and Left = f.Left + 20.
                Double dfac = (double)((double)f.value.Length - (double)this.value.Length) / (double)f.value.Length;
                int n = (int)(dfac * (f.Right - f.Left));
                this.Left = f.Left + n;
            }
            catch (Exception ex0)
            {
                String se0 = ex0.StackTrace;
                throw;
            }

        }

        /// <summary>
        /// Cuts this field in two when RightValue is shorter or longer than the current text.
        /// NewField1 carries RightValue on the left part of the box. NewField2 carries what
        /// ConvertTo.Substring returns for value at RightValue's length, placed against the right
        /// edge. Equal lengths mean there is nothing to split, so both outputs stay null and the
        /// method returns false.
        /// </summary>
        private bool SplitField(out @field f1, out @field f2, String RightValue, String Name)
        {
            f1 = null;
            f2 = null;
            if (value.Length != RightValue.Length)
            {
                @field NewField1 = new @field();
                NewField1.AssignLeft(this, RightValue);
                @field NewField2 = new @field();
                NewField2.AssignRight(this, ConvertTo.Substring(value, RightValue.Length));
                modDebug.log_debug2("SplitField", "Split " + Name + " '" + value + "'='" + NewField1.value + "'+'" + NewField2.value + "'");
                f1 = NewField1;
                f2 = NewField2;
                return true;
            }
            else
                return false;
        }

        /// <summary>
        /// Runs the pattern over the field text and splits only when RegBase reports a match. With
        /// no match, both outputs are null and the result is false.
        /// </summary>
        internal bool SplitFieldByRegExp(out @field f1, out @field f2, String RegExp, String Name)
        {
            String RightValue = "";

            try
            {
                f1 = null;
                f2 = null;
                bool Result = false;
                if (RegBase.ProcessValueByFormatExp(RegExp, true, this.value, out RightValue))
                {
                    return SplitField(out f1, out f2, RightValue, Name);
                }
                return Result;
            }
            catch (Exception ex0)
            {
                String se0 = ex0.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Chooses the earlier of two matches, treating a negative Idx as "not found". If both are
        /// negative, Idx1 is returned. At the same start the longer SubStr wins, and Idx1 wins full
        /// ties. For example, (5,"12") against (5,"12.50") returns the second.
        /// </summary>
        internal static LineIndex MinIndex(LineIndex Idx1, LineIndex Idx2)
        {
            if (Idx2.Idx < 0)
                return Idx1;

            if (Idx1.Idx < 0)
                return Idx2;

            if (Idx1.Idx < Idx2.Idx)
                return Idx1;

            if (Idx2.Idx < Idx1.Idx)
                return Idx2;

            if (Idx1.SubStr.Length >= Idx2.SubStr.Length)
                return Idx1;

            return Idx2;
        }

        /// <summary>
        /// Returns a character position at which to cut value, or -1 when none of the eight
        /// searches finds anything.
        /// </summary>
        internal int SplitPositionByRegExp()
        {
            // suche alle Datumswerte
            LineIndex Idx11 = RegBase.GetMatchValuesByFormatExp(RegBase.RE_Dat, true, value);
            // suche Währungswerte
            LineIndex Idx21 = RegBase.GetMatchValuesByFormatExp(RegBase.RE_Amount_All, true, value);
            // suche Nummern mit Komma
            LineIndex Idx13 = RegBase.GetMatchValuesByFormatExp(RegBase.RE_DecimalNumber, true, value);
            // suche langen Zahlencode
            LineIndex Idx23 = RegBase.GetMatchValuesByFormatExp(RegBase.RE_LongNumber, true, value);
            // suche Quantity
            LineIndex Idx31 = RegBase.GetMatchValuesByFormatExp(RegBase.RE_Quantity, true, value);
            // suche signed Nummer
            LineIndex Idx33 = RegBase.GetMatchValuesByFormatExp(RegBase.RE_SignedNumber, true, value);
            // suche nach Währungsbezeichnung
            LineIndex Idx41 = RegBase.GetCurrencyPositionValues(value);
            // suche nach Uhrzeit
            LineIndex Idx43 = RegBase.GetMatchValuesByFormatExp(RegBase.RE_Time, true, value);

            // Because MinIndex prefers its first argument on full ties, a search listed earlier in
            // this nesting beats a later one that starts at the same place and has the same
            // length.
            LineIndex Idx51 = MinIndex(MinIndex(MinIndex(MinIndex(Idx11, Idx21), MinIndex(Idx13, Idx23)), MinIndex(MinIndex(Idx31, Idx33), Idx41)), Idx43);

            // Example: if the earliest match starts at 6, the result is 6. If it starts at 0 with
            // a 5-character SubStr, the result is 5, so the matched value becomes the first part.
            if (Idx51.Idx < 0)                                          // Nicht gefunden
                return -1;
            else if (Idx51.Idx == 0)                                    // Prefix: Split im Suffix
                return Idx51.SubStr.Length;
            else
                return Idx51.Idx;                                       // Split im Prefix
        }

        /// <summary>
        /// A result of -1 means no split and 0 is returned for text shorter than two characters.
        /// Any other result is a position for Split.
        /// </summary>
        internal int SplitPosition()
        {
            try
            {
                if (value.Length < 2)
                    return 0;

                int spos = SplitPositionByRegExp();

                if (spos >= 0)
                    return spos;

                // amount oder percentrate
                int pos0, pos1;
                // Digits with an optional comma or dot decimal part of one to five digits,
                // followed by a character that is neither a digit nor a separator and then the
                // rest. Group 3 is that trailing text.
                string RE = @"([0-9]+([,\.][0-9]{1,5})?)([^0-9,\.].*)";
                if (RegBase.GetSubfieldByRE(RE, 3, true, ref value, out pos0, out pos1))
                {
                    // The trailing text is a split point only when it starts past the first
                    // position and the text before it is accepted by Matching.QuantityUnit.
                    if (pos0 > 1)
                    {
                        string Prefix = ConvertTo.Substring(value, pos0 - 1);

                        if (Matching.QuantityUnit(Prefix))
                            return pos0 - 1;
                    }
                }

                return -1;
            }
            catch (Exception ex0)
            {
                String se0 = ex0.StackTrace;
                throw;
            }

        }

        /// <summary>
        /// Position must lie between 0 and value.Length, or Substring throws. Both parts are
        /// clones, so they keep every other value of this field. Each part gets a width
        /// proportional to its character count, measured from its own outer edge.
        /// </summary>
        internal void Split(int Position, out @field f1, out @field f2)
        {
            f1 = null;
            f2 = null;
            f1 = Clone();
            f2 = Clone();
            f2.value = this.value.Substring(Position);
            f1.value = this.value.Substring(0, Position);
            double dPeriod = Math.Abs(Right - Left);
            // Example: Left 100, Right 200, ten characters, Position 4. Then f1.Right is 140 and
            // the remaining 6 characters give f2.Left as 200 - 60 = 140.
            f1.Right = f1.Left + (int)Math.Round(dPeriod * Position / value.Length, MidpointRounding.AwayFromZero);
            Position = value.Length - Position;
            f2.Left = f2.Right - (int)Math.Round(dPeriod * Position / value.Length, MidpointRounding.AwayFromZero);
            // Rounding away from zero can make the parts overlap. For example, width 5, two
            // characters and Position 1 give f1.Right 3 and f2.Left 2, and swapping turns these
            // into 2 and 3.
            if (f1.Right > f2.Left)
            {
                int h = f1.Right;
                f1.Right = f2.Left;
                f2.Left = h;
            }
            // The parts must not share a coordinate, so in the 140 and 140 example f2.Left becomes
            // 141.
            if (f1.Right == f2.Left)
                f2.Left++;
        }

    }

    /// <summary>
    /// Global weights read from license parameters. Until Reset runs, every weight is 0 and AreUsed
    /// is false.
    /// </summary>
    internal static class FieldWeights
    {
        private static int gMaxFieldWheight;
        private const String csLicKeyMaxFieldWeight = "LicensedFieldWeights";
        private const String csLicKeyFieldWeightCustomSearch = "CtxCustomSearchWeight";
        private const String csLicKeyFieldWeightComplexFinder = "CtxInvoiceFieldWeight";
        private const String csLicKeyFieldWeightTable = "TableWeight";
        private static int gFieldWeightCustomSearch;
        private static int gFieldWeightComplexFinder;

        internal static Boolean AreUsed;

        internal static int Max
        {
            get { return gMaxFieldWheight; }
        }

        internal static int ComplexFinder
        {
            get { return gFieldWeightComplexFinder; }
        }

        internal static int CustomSearch
        {
            get { return gFieldWeightCustomSearch; }
        }

        internal static void Reset()
        {
            String Method = "FieldWeights.Reset";

            gMaxFieldWheight = Externals.GetLicenseParameterAsInt(csLicKeyMaxFieldWeight);
            // A zero maximum leaves counting off and does not read the other weights. AreUsed also
            // stays as it was, so a true from an earlier Reset is kept.
            if (gMaxFieldWheight == 0)
            {
                modDebug.log_debug(Method, "Field weight counting not activated");
            }
            else
            {
                modDebug.log_debug(Method, "Field weight counting active: " + gMaxFieldWheight.ToString());
                // AreUsed and all three weights are set before the checks below, so they keep
                // these values even when one of the checks throws.
                AreUsed = true;
                gFieldWeightCustomSearch = Externals.GetLicenseParameterAsInt(csLicKeyFieldWeightCustomSearch);
                gFieldWeightComplexFinder = Externals.GetLicenseParameterAsInt(csLicKeyFieldWeightComplexFinder);
                Finders.TableFinder.FieldWeight = Externals.GetLicenseParameterAsInt(csLicKeyFieldWeightTable);
                // Active counting requires the document-model feature and a non-zero weight for
                // each of the three finders, or it throws ApplicationException.
                if (!Externals.SupportsFeature(Zendelor.DCore.Interop.ECoreFeature.ecoreFeature_DOCMODEL_V7))
                    throw new System.ApplicationException("License with field weight counting active, but plattform is missing doc model patch");
                if (gFieldWeightCustomSearch == 0)
                    throw new System.ApplicationException("Field weight for custom search missing in license file");
                if (gFieldWeightComplexFinder == 0)
                    throw new System.ApplicationException("Field weight for complex finder missing in license file");
                if (Finders.TableFinder.FieldWeight == 0)
                    throw new System.ApplicationException("Field weight for table missing in license file");
            }
        }
    }

    /// <summary>
    /// Growable table that maps candidate positions to field indices. A missing slot reads as -1.
    /// </summary>
    internal class CFieldCandIndex
    {
        private int[] m_FieldCandIndex;

        public int this[int Index]
        {
            get
            {
                try
                {
                    // A null array reads as 0, not -1.
                    if (m_FieldCandIndex == null)
                        return (int)0;

                    if ((Index >= 0) && (Index <= m_FieldCandIndex.GetUpperBound(0)))
                    {
                        return m_FieldCandIndex[Index];
                    }
                    else
                        return (int)(-1);
                }
                catch (Exception ex0)
                {
                    String se0 = ex0.StackTrace;
                    throw;
                }
            }
            set
            {
                try
                {
                    // An index of -1 with a null array gives an empty array. Any smaller index
                    // makes array creation throw OverflowException.
                    if (m_FieldCandIndex == null)
                        m_FieldCandIndex = new int[Index + 1];

                    int iPos = m_FieldCandIndex.GetUpperBound(0);
                    // Growth fills every new slot with -1. For example, setting slot 3 on the
                    // empty table from the constructor makes four slots, -1 -1 -1 v.
                    if (Index > iPos)
                    {
                        Array.Resize(ref m_FieldCandIndex, Index + 1);
                        for (int i = iPos + 1; i <= Index; i++)
                            m_FieldCandIndex[i] = (int)(-1);
                    }

                    // A negative index is ignored here, so writing to it changes nothing.
                    if ((Index >= 0) && (Index <= m_FieldCandIndex.GetUpperBound(0)))
                    {
                        m_FieldCandIndex[Index] = value;
                    }
                }
                catch (Exception ex0)
                {
                    String se0 = ex0.StackTrace;
                    throw;
                }
            }
        }

        /// <summary>
        /// This is -1 for an empty table.
        /// </summary>
        public int Ubound
        {
            get
            {
                try
                {
                    return m_FieldCandIndex.GetUpperBound(0);
                }
                catch (Exception ex0)
                {
                    String se0 = ex0.StackTrace;
                    throw;
                }
            }
        }

        internal CFieldCandIndex()
        {
            m_FieldCandIndex = new Int32[0] { };
        }

        /// <summary>
        /// Copies through the indexer, so the copy grows one slot at a time and ends with the same
        /// length and values.
        /// </summary>
        internal CFieldCandIndex Clone()
        {
            CFieldCandIndex r = new CFieldCandIndex();
            for (int i = 0; i <= m_FieldCandIndex.GetUpperBound(0); i++)
                r[i] = this.m_FieldCandIndex[i];

            return r;
        }
    }

    /// <summary>
    /// Line box that owns a list of fields and a candidate table pointing into that list. Guete,
    /// DistUpper and DistLower are copied as they are and not used here.
    /// </summary>
    internal class Line : IGenCloneable<Line>
    {
        public Int32 Top;
        public Int32 Bottom;
        public Int32 Left;
        public Int32 Right;
        public int DistUpper;
        public int DistLower;
        public double Guete;
        internal VarArray<@field> fields;
        public bool Expanded;
        public bool TableLine;
        public string dbuf;

        internal CFieldCandIndex FieldCandIndex;

        /// <summary>
        /// Looks up a candidate position through the owner's FieldCandIndex and returns that field.
        /// It returns null for a negative position, a position past Ubound or a stored index below
        /// zero.
        /// </summary>
        internal class CFieldCand
        {
            private Line m_Owner;

            public CFieldCand(Line Owner)
            {
                m_Owner = Owner;
            }

            public @field this[int Index]
            {
                get
                {
                    if (Index < 0) return null;
                    if (m_Owner == null) return null;
                    if (m_Owner.FieldCandIndex == null) return null;
                    if (Index > m_Owner.FieldCandIndex.Ubound) return null;
                    // The position is replaced by the field index stored for it, so the result is
                    // an entry of fields and not a separate copy.
                    Index = m_Owner.FieldCandIndex[Index];
                    if (Index < 0) return null;
                    if (Index > m_Owner.fields.Count) return null;
                    return m_Owner.fields[Index];
                }
            }
        }

        internal Line.CFieldCand FieldCand;

        public Line()
        {
            try
            {
                FieldCandIndex = new CFieldCandIndex();
                fields = new VarArray<@field>();
                FieldCand = new Line.CFieldCand(this);
            }
            catch (Exception ex0)
            {
                string se0 = ex0.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Deep copy: each field is cloned, and the candidate table is copied slot by slot into the
        /// new Line's own table. The new FieldCand points at the new Line.
        /// </summary>
        public Line Clone()
        {
            try
            {
                Line r = new Line();
                r.TableLine = this.TableLine;
                r.Expanded = this.Expanded;
                r.DistUpper = this.DistUpper;
                r.DistLower = this.DistLower;
                r.Top = this.Top;
                r.Bottom = this.Bottom;
                r.Left = this.Left;
                r.Right = this.Right;
                r.Guete = this.Guete;
                r.fields = new VarArray<@field>();
                for (int i = 0; i <= fields.Count - 1; i++)
                {
                    @field f;
                    @field let = this.fields[i];
                    f = let.Clone();
                    r.fields.Add(f);
                }
                r.dbuf = dbuf;

                for (int i = 0; i <= FieldCandIndex.Ubound; i++)
                {
                    r.FieldCandIndex[i] = FieldCandIndex[i];
                }

                return r;
            }
            catch (Exception ex0)
            {
                String se0 = ex0.StackTrace;
                throw;
            }
        }

        /// <summary>
        /// Turns 9999 entries into -1, the value that FieldCand treats as "no field". Only slots
        /// below the field count are checked.
        /// </summary>
        public void NormFieldIndex()
        {
            for (int i = 0; i < fields.Count; i++)
                if (FieldCandIndex[i] == 9999) FieldCandIndex[i] = -1;
        }

        public void Add(@field NewField)
        {
            fields.Add(NewField);
        }

        /// <summary>
        /// Builds a field from a recognised item. The sheet side is always the front, lIndex is 0,
        /// and the other values are copied from the item.
        /// </summary>
        public void Add(Finders.IRecoItem NewValue)
        {
            @field f = new @field();
            f.value = NewValue.Value;
            f.lIndex = 0;
            f.LineNo = NewValue.Line;
            f.Left = NewValue.Left;
            f.Right = NewValue.Right;
            f.Top = NewValue.Top;
            f.Bottom = NewValue.Bottom;
            f.SheetIndex = NewValue.Page;
            f.SheetSide = ESheetSide.ssFront;
            Add(f);
        }

        public int Count
        {
            get { return fields.Count; }
        }
    }
}
