/*
 * Finds the values of one named region in recognized text and can write them into a result RID.
 * FindRegion(name) chooses a database lookup when a CAT table configuration exists, otherwise a
 * regular expression taken from the region template's validation format. The three-argument
 * FindRegion instead dispatches on the template's search flag and region type to field, amount,
 * quantity, date or text finders. When writing applies, one hit becomes the field value, several
 * hits become alternatives, and the field keeps a value only if all hits share one text.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using BRAROZO.X4D.Context.Internal;

using Zendelor.DRecoResult.Interop;
using Zendelor.DRID.Interop;
using Zendelor.DCID.Interop;
using Zendelor.LibDGraph2.Interop;
using BRAROZO.X4D.CAT;
using FreeText = BRAROZO.X4D.CAT.FreeText;
using Zendelor.DCore.Interop;
using ERegionType = Zendelor.DCID.Interop.ERegionType;


namespace DContextEngine.Finders
{
    public class SingleRegionFinder
    {
        private CFreeText _RecoText;
        private RID _Result;
        private Pages _RecoResult = null;
        /// <summary>
        /// Defaults to true; writing also needs _Result to be non-null and to contain the region.
        /// </summary>
        private bool _WriteResult = true;

        /// <summary>
        /// Converts by serializing the pages to a binary buffer and reading that buffer into a new
        /// FreeText; FreeText2Pages does the reverse.
        /// </summary>
        private FreeText.FreeText Pages2FreeText(Pages Dft)
        {
            byte[] B = Dft.WriteBinaryBuffer();
            FreeText.FreeText vO = new BRAROZO.X4D.CAT.FreeText.FreeText();
            vO.ReadFromBuffer(B);
            return vO;
        }

        private Pages FreeText2Pages(FreeText.FreeText Ft)
        {
            byte[] B = Ft.WriteToBuffer();
            Pages vO = new PagesClass();
            vO.ReadBinaryBuffer(ref B);
            return vO;
        }

        #region public Constructors
        public SingleRegionFinder(RID TargetRid, Zendelor.DRecoResult.Interop.Pages Dft)
        {
            CFreeText Ft = new CFreeText(Pages2FreeText(Dft));
            Init(TargetRid, Ft);
            // Keeps the original Pages object; the other constructors leave it null.
            _RecoResult = Dft;
        }

        public SingleRegionFinder(RID TargetRid, FreeText.FreeText Ft)
        {
            Init(TargetRid, new CFreeText(Ft));
        }

        public SingleRegionFinder(RID TargetRid, CFreeText Ft)
        {
            Init(TargetRid, Ft);
        }

        public SingleRegionFinder(RID TargetRid, FreeText.FreeText Ft, bool WriteResult)
        {
            _WriteResult = WriteResult;
            Init(TargetRid, new CFreeText(Ft));
        }

        internal SingleRegionFinder(RID TargetRid, CFreeText Ft, bool WriteResult)
        {
            _WriteResult = WriteResult;
            Init(TargetRid, Ft);
        }
        #endregion

        private void Init(RID TargetRid, CFreeText Ft)
        {
            _RecoText = Ft;
            _Result = TargetRid;
        }

        /// <summary>
        /// Resolves the template's validation format name to a regular expression, and the
        /// shorthand "num" becomes "[0-9]+". Returns null when the template has no format or the
        /// expression is empty, though the ignore flags are set before that last check.
        /// </summary>
        internal static string GetRegExpConfig(string RegionName, out bool IgnoreLeft, out bool IgnoreRight)
        {
            IRegionTemplate vRgTpl = Externals.CIDRegionTemplate(RegionName);
            IgnoreLeft = false;
            IgnoreRight = false;

            if (vRgTpl.ValidationScheme.Format == null) return null;

            string vFmtName = vRgTpl.ValidationScheme.Format;
            string vRegExp = Externals.CIDRegExp(vFmtName);
            if (vRegExp == "num") vRegExp = "[0-9]+";

            DGraph vXc = vRgTpl.get_CustomNode("XCONTEXT");
            if (vXc != null)
            {
                string vIgnrL= vXc.Root.get_Attribute("IgnoreLeftSegmentBorders");
                string vIgnrR= vXc.Root.get_Attribute("IgnoreRightSegmentBorders");
                // Only the exact text "True" sets a flag; "true" or a missing attribute leaves it
                // false.
                IgnoreLeft = (vIgnrL == "True");
                IgnoreRight = (vIgnrR == "True");
            }

            if (string.IsNullOrEmpty(vRegExp)) return null;
            return vRegExp;
        }

        #region public methods
        public RecoItems FindRegion(string TargetFieldName, SuperDoc SuperDoc, CFreeText Ft)
        {
            RecoItems vO=null;
            IRegionTemplate rgTplt = Externals.CIDRegionTemplate(TargetFieldName);
            // Searched templates go to FieldFinder.FindSF2Field; all others are handled by region
            // type, and types not listed below leave the result null.
            if (BRAROZO.X4D.Context.Internal.SearchField.IsSearched(rgTplt))
                vO = FieldFinder.FindSF2Field(SuperDoc, -1, TargetFieldName);
            else 
            switch (rgTplt.RegionType)
            {
                    case ERegionType.ERT_AmountRegion:
                        vO = new Amounts(Ft, RegBase.Currencies, Amounts.NumberKind.RealAmounts, true);
                        break;
                    case ERegionType.ERT_QuantityRegion:
                        vO = new Amounts(Ft, RegBase.QuantityUnits, Amounts.NumberKind.Other, true);
                        break;
                    case ERegionType.ERT_DateRegion:
                        RID vMRID = null;
                        SuperDoc vSD = SuperDoc;
                        // A level-0 document is replaced by its parent before its ClassData is
                        // read; without ClassData the date finder receives a null RID.
                        if (vSD.Level == 0) vSD = vSD.Parent;
                        if (vSD.ClassData != null)
                        {
                            Zendelor.DCore.Interop.Document vDCD= (Zendelor.DCore.Interop.Document)vSD.ClassData;
                            vMRID= vDCD.Result;
                        }
                        vO = new Dates(Ft, vMRID, RegBase.MonthMapping);
                        break;
                    case ERegionType.ERT_TextRegion:
                        // Text regions run through a second finder on the same text with writing
                        // disabled, so this path never changes a result object.
                        SingleRegionFinder vRx = new SingleRegionFinder(null, Ft, false);
                        vO = vRx.FindRegion(TargetFieldName);
                        break;
            }
            // Non-null results are sorted by position before being returned.
            if (vO!=null) vO.Sort(RecoItemClass.ComparePosition);
            return vO;
        }

        public RecoItems FindRegion(string RegionName)
        {
            // A database configuration takes precedence over a regular expression; a region with
            // neither yields null.
            if (!Externals.CIDRegionExists(RegionName)) return null;

            string vTbl, vCol;
            System.Collections.Generic.List<Conjunctions> vKeyCols= new System.Collections.Generic.List<Conjunctions>();
            System.Collections.Generic.List<string> vChkCols = new System.Collections.Generic.List<string>();
            if (DBValues.GetCATConfig(RegionName, out vTbl, out vCol, vKeyCols, vChkCols))
                return FindRegionFromDB(RegionName, vTbl, vCol, vKeyCols, vChkCols);
            
            bool vIgnoreLeft, vIgnoreRight;
            string vRegExp=GetRegExpConfig(RegionName,out vIgnoreLeft, out vIgnoreRight);
            string vClsPrfx = BRAROZO.X4D.Context.Internal.SearchField.GetClassifierPrefix(RegionName);

            if (!string.IsNullOrEmpty(vRegExp))
                return FindRegionWithRegExp(RegionName, vRegExp, vIgnoreLeft, vIgnoreRight, vClsPrfx);

            return null;
        }

        public RecoItems FindRegionWithRegExp(string RegionName, string RegionExpression, bool IgnoreLeft, bool IgnoreRight, string ClassifierPrefix)
        {
            bool vWriteResult = false;

            // Writing applies only when a result exists, contains this region and _WriteResult is
            // set; otherwise the hits are logged and returned.
            if (_Result != null)
                vWriteResult=_Result.Regions.get_ItemExists(RegionName);

            Logger.Log("FindRegion " + RegionName + " with RegEx " + RegionExpression);
            RecoItems vRx = new RecoItems(_RecoText, -1, 0, RegionExpression, IgnoreLeft, IgnoreRight, ClassifierPrefix, false);
            
            // No match returns an empty collection, whereas FindRegionFromDB returns null in that
            // case.
            if (vRx.Count == 0)
                return vRx;
            
            System.Collections.Generic.HashSet<int> vUsedLines = new System.Collections.Generic.HashSet<int>();

            vWriteResult &= _WriteResult;

            if (!vWriteResult)
            {
                foreach(IRecoItem item in vRx)
                {
                    // Collects the hits' page numbers so AdjustLineNumbers runs once per page.
                    vUsedLines.Add(item.Page);
                    string value = item.Value;
                    Logger.Log("Found " + value + " at line " + item.Line + " Index " + item.Index);
                }
                foreach (int vIdx in vUsedLines)
                    vRx.AdjustLineNumbers(vIdx);
                return vRx;
            }

            //Writing to Result not done when there is no where to write (Result is null)

            foreach (int vIdx in vUsedLines)
                vRx.AdjustLineNumbers(vIdx);
            
            IField vField = (IField)_Result.Regions[RegionName];

            // Exactly one hit writes its text, bounding box and page straight to the field without
            // alternatives.
            if (vRx.Count == 1)
            {
                vField.Value.Text = vRx[0].Value;
                Rectangle vRect = vRx[0].BoundingBox;
                vField.BoundingBox.SetCoordinates(vRect.Left, vRect.Top, vRect.Right, vRect.Bottom);
                vField.SetSheetRef(vRx[0].Page, ESheetSide.ES_Front);
                Logger.Log("Found " + vField.Value.Text + " at line " + vRx[0].Line + " Index " + vRx[0].Index);
                return vRx;
            }
            HashSet<string> vVals = new HashSet<string>();
            int vAlternativeIndex = 0;

            foreach (IRecoItem item in vRx)
            {
                vAlternativeIndex++;
                // Every hit, duplicates included, becomes one alternative, e.g. three hits of
                // "4711" give three alternatives with the same text.
                IValue vCand = vField.Alternatives.Create(-1);
                vCand.Text = item.Value;
                vVals.Add(item.Value);
                Rectangle vRect = item.BoundingBox;
                vCand.BoundingBox.SetCoordinates(vRect.Left, vRect.Top, vRect.Right, vRect.Bottom);
                vCand.SetSheetRef(item.Page, ESheetSide.ES_Front);
                Logger.Log("Found " + vCand.Text + " at line " + item.Line + " Index " + item.Index);
            }

            // As in that example, identical texts make the first hit the field value.
            if (vVals.Count == 1) //only a single value, but for different fields (all alternatives are correct, take the best vote!)
            {
                vField.Value.Text = vRx[0].Value;

                Rectangle vRect = vRx[0].BoundingBox;
                vField.BoundingBox.SetCoordinates(vRect.Left, vRect.Top, vRect.Right, vRect.Bottom);
                vField.SetSheetRef(vRx[0].Page, ESheetSide.ES_Front);
                return vRx;
            }
            else
            {
                // Differing texts leave the field empty with a cleared box, so the choice is left
                // to the alternatives.
                vField.Value.Text = "";
                vField.BoundingBox.Clear();
                return vRx;
            }
        }

        private RecoItems FindRegionFromDB(string RegionName, string TableName, string ValueColumn, System.Collections.Generic.List<Conjunctions> KeyColumns, System.Collections.Generic.List<string> CheckColumns)
        {
            bool vWriteResult = false;

            if (_Result != null)
                vWriteResult = _Result.Regions.get_ItemExists(RegionName);

            Logger.Log("FindRegion " + RegionName + " from Column " + TableName + "." + ValueColumn);
            // Key columns are only logged here: empty conjunctions are skipped, single items are
            // logged as plain key columns, larger ones as an AND block with each column's
            // non-negated flag.
            foreach (Conjunctions _c in KeyColumns)
            {
                if (_c.Count == 0)
                    continue;
                else if (_c.Count == 1)
                {
                    Logger.Log("using KeyColumn " + _c[0].Column);
                    continue;
                }
                else
                {
                    Logger.Log("starting \"AND\" block");
                    foreach (ConjunctionItem _cc in _c)
                        Logger.Log("using +KeyColumn " + _cc.Column + " as " + (!_cc.Negated).ToString());
                    Logger.Log("\"AND\" block complete");
                }
            }
            DBValues vRx = new DBValues(_RecoText, TableName, ValueColumn, KeyColumns, CheckColumns, _Result);
            // No database hit returns null rather than an empty collection.
            if (vRx.Count == 0) return null;

            vWriteResult &= _WriteResult;

            if (!vWriteResult)
            {
                foreach (IRecoItem item in vRx)
                {
                    string value=item.Value;
                    Logger.Log("Found " + value + " at line " + item.Line + " Index " + item.Index);
                }
                return vRx;
            }

            IField vField = (IField)_Result.Regions[RegionName];

            if (vRx.Count == 1)
            {
                vField.Value.Text = vRx[0].Value;
                // The hit's Row value is stored in the field's Row attribute next to the value.
                vField.set_Attribute("Row", vRx[0].Row.ToString());
                Rectangle vRect = vRx[0].BoundingBox;
                vField.BoundingBox.SetCoordinates(vRect.Left, vRect.Top, vRect.Right, vRect.Bottom);
                vField.SetSheetRef(vRx[0].Page, ESheetSide.ES_Front);
                Logger.Log("Found " + vField.Value.Text + " at line " + vRx[0].Line + " Index " + vRx[0].Index);
                return vRx;
            }
            HashSet<string> vVals = new HashSet<string>();
            int vAlternativeIndex = 0;

            foreach (IRecoItem citem in vRx)
            {
                // Rows of the alternatives go to attributes numbered from zero, e.g.
                // AlternativeRow0, AlternativeRow1, AlternativeRow2 for three hits.
                vField.set_Attribute("AlternativeRow" + vAlternativeIndex, citem.Row.ToString());
                vAlternativeIndex++;
                IValue vCand = vField.Alternatives.Create(-1);
                vCand.Text = citem.Value;
                vVals.Add(citem.Value);
                Rectangle vRect = citem.BoundingBox;
                vCand.BoundingBox.SetCoordinates(vRect.Left, vRect.Top, vRect.Right, vRect.Bottom);
                vCand.SetSheetRef(citem.Page, ESheetSide.ES_Front);
                Logger.Log("Found " + vCand.Text + " at line " + citem.Line + " Index " + citem.Index);
            }

            if (vVals.Count == 1) //only a single value, but for different fields (all alternatives are correct, take the best vote!)
            {
                // The same single-text rule as the regex path, with the first hit's Row also
                // stored.
                vField.set_Attribute("Row", vRx[0].Row.ToString());
                vField.Value.Text = vRx[0].Value;
                Rectangle vRect = vRx[0].BoundingBox;
                vField.BoundingBox.SetCoordinates(vRect.Left, vRect.Top, vRect.Right, vRect.Bottom);
                vField.SetSheetRef(vRx[0].Page, ESheetSide.ES_Front);
                return vRx;
            }
            else
            {
                vField.Value.Text = "";
                vField.BoundingBox.Clear();
                return vRx;
            }
        }
        #endregion
    }
}
