using System;
using System.Collections.Generic;
using System.Linq;
using Zendelor.DCore.Interop;
using Zendelor.DRID.Interop;
using DContextEngine;

using DCore = Zendelor.DCore;
using DRID = Zendelor.DRID;
using BRAROZO.X4D.CAT;
using System.IO;
using System.Security.Cryptography;

using System.Web;

namespace BRAROZO.X4D.Context
{
    /// <summary>
    /// Specifies the methods that are available for splitting compare two strings to each other. If more than one property is true, a logical AND is used, so all methods need to add up for the function to return true.
    /// </summary>
    public class SplitCompareMethods
    {
        /// <summary>
        /// String 1 must exactly match String 2.
        /// </summary>
        public bool Equal { get { return this._Equal; } set { this._Equal = value; } }
        /// <summary>
        /// String 1 must start with String 2.
        /// </summary>
        public bool StartFirst { get { return this._StartFirst; } set { this._StartFirst = value; } }
        /// <summary>
        /// String 2 must start with String 1.
        /// </summary>
        public bool StartSecond { get { return this._StartSecond; } set { this._StartSecond = value; } }
        /// <summary>
        /// String 1 must contain String 2 one way or another.
        /// </summary>
        public bool Substring { get { return this._SubString; } set { this._SubString = value; } }
        /// <summary>
        /// Fuzzy match rules will be applied to the strings.
        /// </summary>
        public bool Fuzzy { get { return this._Fuzzy; } set { this._Fuzzy = value; } }

        /// <summary>
        /// Two instances are equal when all five flags match.
        /// </summary>
        public override bool Equals(object obj)
        {
            if (obj == null) return false;
            if (!(obj is SplitCompareMethods)) return false;

            SplitCompareMethods o = obj as SplitCompareMethods;
            if (o == null) return false;

            return o._Equal == this._Equal && o._Fuzzy == this._Fuzzy && o._StartFirst == this._StartFirst && o._StartSecond == this._StartSecond && o._SubString == this._SubString;
        }

        public override int GetHashCode()
        {
            // The sum of the five flag hashes is the same for any two instances with the same
            // number of true flags. That keeps it consistent with Equals.
            return this._Equal.GetHashCode() + this._Fuzzy.GetHashCode() + this._StartFirst.GetHashCode() + this._StartSecond.GetHashCode() + this._SubString.GetHashCode();
        }

        /// <summary>
        /// By default only an exact match is required.
        /// </summary>
        bool _Equal = true;
        bool _StartFirst = false;
        bool _StartSecond = false;
        bool _SubString = false;
        bool _Fuzzy = false;
    }

    /// <summary>
    /// Methods for performing a doc split decision. Your transition must have "UseDocSplitting a" flag under advanced settings.
    /// </summary>
    public static class DocSplitting
    {
        /// <summary>
        /// Specifies how deviated two strings may deviate form each other at maximum, as long as MaxRelDeviation is met. (Ie. its an and clause).
        /// </summary>
        public static int MaxDeviation {get{return Internal.DocSplitting.MaxDeviation;} set{Internal.DocSplitting.MaxDeviation = value;}}
        /// <summary>
        /// Specifies how deviated two strings may deviate form each other relative to the longest string's length. Uses 1 as a 100%, thus a .10 would signify a 10% allowed deviation.
        /// </summary>
        public static double MaxRelDeviation { get { return Internal.DocSplitting.MaxRelDeviation; } set { Internal.DocSplitting.MaxRelDeviation = value; } }
        /// <summary>
        /// Specifies which compare methods that de allowed to be done when comparing two strings.
        /// </summary>
        public static SplitCompareMethods CompareMethod { get { return Internal.DocSplitting.CompareMethod; } }
        /// <summary>
        /// When applying fuzzy string logic, all characters in this string will be ignored when comparing. This is especially useful for ignoring whitespaces.
        /// </summary>
        public static String IgnoreChars { get { return Internal.DocSplitting.IgnoreChars; } set { Internal.DocSplitting.IgnoreChars = value; } }
        /// <summary>
        /// When applying fuzzy string logic, setting this property to false will allow for case-insensitive comparisons.
        /// </summary>
        public static Boolean CaseSensitive { get { return Internal.DocSplitting.CaseSensitive; } set { Internal.DocSplitting.CaseSensitive = value; } }

        /// <summary>
        /// THE function that should be called for context docsplitting. When run, variable (native) information is sent to CTX, which performs string comparisons to a preconfigured library to determine if one document ends and another one starts.
        /// This function itself is basically a wrapper around the Script "BRAROZO.X4D.Context.DesignerSupport.DocSplitting.CombineSearchesToSplitDecision" which has the main logic for the document splitting, that in essence is the exact same as this  function,
        /// but intended for use in the designer.
        /// </summary>
        /// <param name="App">The native Application object</param>
        /// <param name="oPage">The current page</param>
        /// <returns>True if this sheet starts a new doc. False otherwhise.</returns>
        public static bool CombineSearchesToSplitDecision(Zendelor.DCore.Interop.Controller App, Zendelor.DCore.Interop.Page oPage)
        {
            // Passing null makes the overload create and connect its own context.
            return CombineSearchesToSplitDecision(App, null, oPage);
        }

        /// <summary>
        /// THE function that should be called for context docsplitting. When run, variable (native) information is sent to CTX, which performs string comparisons to a preconfigured library to determine if one document ends and another one starts.
        /// This function itself is basically a wrapper around the Script "BRAROZO.X4D.Context.DesignerSupport.DocSplitting.CombineSearchesToSplitDecision" which has the main logic for the document splitting, that in essence is the exact same as this  function,
        /// but intended for use in the designer.
        /// </summary>
        /// <param name="App">The native Application object</param>
        /// <param name="Ctx">A context controller object. If unsure of what to pass here, apply "Nothing"</param>
        /// <param name="oPage">The current page</param>
        /// <returns>True if this sheet starts a new doc. False otherwhise.</returns>
        public static bool CombineSearchesToSplitDecision(Zendelor.DCore.Interop.Controller App, DContextEngine.Context Ctx, Zendelor.DCore.Interop.Page oPage)
        {
            // The region name defaults to "DocSplitId" unless a non-empty name is configured in
            // Internal.DocSplitting.
            String sDocSplitId = "DocSplitId";
            if (!String.IsNullOrEmpty(Internal.DocSplitting.DocSplitId)) sDocSplitId = Internal.DocSplitting.DocSplitId;

            DCore.Interop.Controller _App;

            _App = App;            

            // Without a caller-supplied context, a new one is created and connected to the
            // controller on every call.
            if (Ctx == null)
            {
                Ctx = new DContextEngine.Context();
                Ctx.Connect(_App);
            }

            Dictionary<string, DContextEngine.Finders.IRecoItem> Items = new Dictionary<string, DContextEngine.Finders.IRecoItem>();

            DCore.Interop.SuperDoc oSuperDoc = oPage.Sheet.SuperDoc;

            // Items starts empty and is filled by the search. Only the keys it adds below get
            // written as regions on the page.
            bool RetVal = Internal.DocSplitting.CombineSearchesToSplitDecision(_App, oSuperDoc, Items);

            // Each found item is copied to a fixed region with a "CtxInt" prefix. The region is
            // created only if it is missing, so repeated runs reuse it. Old alternatives are
            // cleared so that only the new value remains.
            if (Items.ContainsKey("DocNumber"))
            {
                if (!oPage.Result.Regions.get_ItemExists("CtxIntDocNumber")) oPage.Result.Regions.Create("CtxIntDocNumber", DRID.Interop.ERegionType.ertFixed);
                DRID.Interop.IField xItem = (DRID.Interop.IField)oPage.Result.Regions.get_Item("CtxIntDocNumber");
                xItem.SetSheetRef(oSuperDoc.Index, DRID.Interop.ESheetSide.sdLeft);
                DContextEngine.Finders.IRecoItem y = Items["DocNumber"];
                // DocNumber takes Value, while the other items take DBValue.
                xItem.Value.Text = y.Value;
                xItem.Alternatives.Clear();
                xItem.BoundingBox.SetCoordinates(y.Left, y.Top, y.Right, y.Bottom);
            }

            if (Items.ContainsKey("SeparatorBarCode"))
            {
                if (!oPage.Result.Regions.get_ItemExists("CtxIntSeparatorBarCode")) oPage.Result.Regions.Create("CtxIntSeparatorBarCode", DRID.Interop.ERegionType.ertFixed);
                DRID.Interop.IField xItem = (DRID.Interop.IField)oPage.Result.Regions.get_Item("CtxIntSeparatorBarCode");
                xItem.SetSheetRef(oSuperDoc.Index, DRID.Interop.ESheetSide.sdLeft);
                DContextEngine.Finders.IRecoItem y = Items["SeparatorBarCode"];
                xItem.Value.Text = y.DBValue;
                xItem.Alternatives.Clear();
                xItem.BoundingBox.SetCoordinates(y.Left, y.Top, y.Right, y.Bottom);
            }

            if (Items.ContainsKey("Page1Phrase"))
            {
                if (!oPage.Result.Regions.get_ItemExists("CtxIntPage1Phrase")) oPage.Result.Regions.Create("CtxIntPage1Phrase", DRID.Interop.ERegionType.ertFixed);
                DRID.Interop.IField xItem = (DRID.Interop.IField)oPage.Result.Regions.get_Item("CtxIntPage1Phrase");
                xItem.SetSheetRef(oSuperDoc.Index, DRID.Interop.ESheetSide.sdLeft);
                DContextEngine.Finders.IRecoItem y = Items["Page1Phrase"];
                xItem.Alternatives.Clear();
                xItem.Value.Text = y.DBValue;
                xItem.BoundingBox.SetCoordinates(y.Left, y.Top, y.Right, y.Bottom);
            }

            // Fingerprint gets no bounding box, only text.
            if (Items.ContainsKey("Fingerprint"))
            {
                if (!oPage.Result.Regions.get_ItemExists("CtxIntFingerprint")) oPage.Result.Regions.Create("CtxIntFingerprint", DRID.Interop.ERegionType.ertFixed);
                DRID.Interop.IField xItem = (DRID.Interop.IField)oPage.Result.Regions.get_Item("CtxIntFingerprint");
                xItem.SetSheetRef(oSuperDoc.Index, DRID.Interop.ESheetSide.sdLeft);
                DContextEngine.Finders.IRecoItem y = Items["Fingerprint"];
                xItem.Alternatives.Clear();
                xItem.Value.Text = y.DBValue;
            }

            // The first superdoc seen seeds the stored split id, so a first page that does not
            // start a document still gets a non-empty id below.
            if (String.IsNullOrEmpty(Internal.DocSplitting.LastDocSplitIdStr)) Internal.DocSplitting.LastDocSplitIdStr = oSuperDoc.Id;

            if (!oPage.Result.Regions.get_ItemExists(sDocSplitId)) oPage.Result.Regions.Create(sDocSplitId, DRID.Interop.ERegionType.ertFixed);
            DRID.Interop.IField xDocSplitIdField = (DRID.Interop.IField)oPage.Result.Regions.get_Item(sDocSplitId);
            // The field first gets this superdoc's id. When no split is decided, line 315
            // overwrites it with the stored id, so continuation pages share the id of the page
            // that started their document.
            xDocSplitIdField.Value.Text = oSuperDoc.Id;
            xDocSplitIdField.Value.SetSheetRef(oSuperDoc.Index, DRID.Interop.ESheetSide.sdLeft);
            // LastDocSplitIdStr is only seeded here, never advanced. Any update when a new
            // document starts has to happen inside Internal.DocSplitting.
            if (RetVal == false) xDocSplitIdField.Value.Text = Internal.DocSplitting.LastDocSplitIdStr;

            return RetVal;
        }
    }
}

namespace BRAROZO.X4D.Context.DesignerSupport
{
    /// <summary>
    /// Document splitting functions intended for use in the designer.
    /// </summary>
    public static class DocSplitting
    {
        /// <summary>
        /// Runs the configured searches on the page's superdoc and decides whether it starts a new document. Found items are returned in Items.
        /// </summary>
        public static bool CombineSearchesToSplitDecision(DCore.Interop.Controller App, DCore.Interop.SuperDoc PageSD, Dictionary<string, DContextEngine.Finders.IRecoItem> Items)
        {
            return Internal.DocSplitting.CombineSearchesToSplitDecision(App, PageSD, Items);
        }

        /// <summary>
        /// Resets the splitting state at the given page's superdoc.
        /// </summary>
        public static bool ResetSplittingAtPage(DCore.Interop.SuperDoc PageSD)
        {
            // Returns whatever Internal.DocSplitting.True returns for this superdoc.
            return Internal.DocSplitting.True(PageSD);
        }
    }
}
