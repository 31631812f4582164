/*
 * Finds dates in recognized free text and keeps them as DateClass items in this collection. Both
 * constructors first call Init, which uses Prepare to fetch the date format for the result's
 * creditor, or else its country, from the Master_DateFormat table. Init then selects the
 * field-specific reco and runs DateSearch with those settings and any month-name mapping. AddPage
 * filters the returned captures by page and top position, keeps only text that parses as a date
 * with a year of 1900 or later, and builds each item with the CalendarShift that Prepare set.
 * AdjustLineNumbers(-1) then runs once over everything added.
 */
using System;
using System.Linq;
using Zendelor.DRecoResult.Interop;
using Zendelor.DRID.Interop;
using BRAROZO.X4D.CAT;
using Zendelor.LibDGraph2.Interop;
using BRAROZO.X4D.CAT.FreeText;
using System.Xml.Linq;

namespace DContextEngine.Finders
{
    // Container for dates ... extension of RecoItems
    class Dates : RecoItems
    {
        /// <summary>
        /// Reads the ClassifierPrefix attribute of the Dates context configuration on every access,
        /// and yields null when no Dates configuration exists.
        /// </summary>
        internal static string RecoPrefix
        {
            get
            {
                DNode GenericConfig = Externals.CIDContextConfig("Dates");
                String RecoPrefix = null;
                if (GenericConfig != null) RecoPrefix = GenericConfig.get_Attribute("ClassifierPrefix");
                return RecoPrefix;
            }
        }


        /// <summary>
        /// Years added to every date value built by AddPage; 0 keeps the text as found. Prepare
        /// overwrites it inside Init, so it holds the table value only after Init has run, which is
        /// why AddPage must come after Init.
        /// </summary>
        int CalendarShift = 0;

        // from Tables
        public Dates(CFreeText Cft, RID Result, CDictionary<String, int> MonthMapping)
            : base(Cft)
        {
            Pages Dft = ConvertTo.Pages(Cft.FreeText);
            // Init also sets CalendarShift and the current reco on RecoText, so it has to run
            // before AddPage.
            BRAROZO.X4D.CAT.Extended.CaptureCollection Candidates = Init(Cft.FreeText, Result, MonthMapping);
            // Starts the collection empty so that it holds only the filtered captures added next.
            Clear();
            // Top 0 drops only boxes with a negative top, and each pass keeps just the captures
            // whose PageIndex equals i.
            for (int i = 0; i < Cft.Pages.Count; i++) AddPage(i, 0, Candidates);
            AdjustLineNumbers(-1);
        }

        // From CID
        public Dates(CFreeText Ft, int PageNum, int Top, RID Result, CDictionary<String, int> MonthMapping)
            : base(Ft)
        {
            // Reset here, but Init's call to Prepare replaces it with the table value before any
            // date is built.
            CalendarShift = 0;
            byte[] FTBuffer = Ft.FreeText.WriteToBuffer();
            Pages DftPages = new Pages();
            DftPages.ReadBinaryBuffer(ref FTBuffer);
            BRAROZO.X4D.CAT.Extended.CaptureCollection Candidates = Init(Ft.FreeText, Result, MonthMapping);

            Clear();
            // Keeps only the given page and captures at or below Top; a negative PageNum accepts
            // every page.
            AddPage(PageNum, Top, Candidates);
            AdjustLineNumbers(-1);
        }


        void AddPage(int PageNum, int Top,
            BRAROZO.X4D.CAT.Extended.CaptureCollection Candidates)
        {
            foreach (BRAROZO.X4D.CAT.Extended.Capture Dft in Candidates)
            {
                // The page test applies only when PageNum is non-negative, e.g. PageNum -1 keeps
                // captures from all pages, while PageNum 2 keeps only those with PageIndex 2.
                if (Dft.PageIndex != PageNum) if (PageNum >= 0) continue;
                // Captures whose box starts above the Top coordinate are dropped.
                if (Dft.BoundingBox.Top < Top) continue;

                String Content = Dft.Result;
                DateTime Date;
                // TryParse follows the current culture; text it cannot read is skipped, and so is
                // any year before 1900, e.g. 1899-12-31.
                if (!DateTime.TryParse(Content, out Date)) continue;
                if (Date.Year < 1900) continue;

                // The item's value is the capture text, shifted by CalendarShift years when that
                // is not zero.
                DateClass CurDate = new DateClass(Dft, CalendarShift, RecoText);
                Add(CurDate);
            }
        }

        /// <summary>
        /// Same filters as the capture overload, applied to objects from a Finder search.
        /// </summary>
        void AddPage(int PageNum, int Top, Object[] FoundObjects)
        {
            foreach (Object d in FoundObjects)
            {
                DateTime Date;
                // Every object must be an ITxtBox, otherwise this cast throws
                // InvalidCastException.
                ITxtBox Dft = (ITxtBox)d;
                if (Dft.Page != PageNum) if (PageNum >= 0) continue;
                if (Dft.Box.GetTop() < Top) continue;
                String Content = Dft.InternalFormat;
                if (!DateTime.TryParse(Content, out Date)) continue;
                if (Date.Year < 1900) continue;
                DateClass CurDate = new DateClass(Dft, CalendarShift, RecoText);
                Add(CurDate);
            }
        }


        /// <summary>
        /// Picks the first Master_DateFormat row matching the creditor, or else the country.
        /// Without a result, the default country code and a fixed creditor text are used. With no
        /// ID column or no matching row, NumOrder and DateSeparator stay empty and CalendarShift
        /// stays 0.
        /// </summary>
        static void Prepare(RID Result, out String NumOrder, out String DateSeparator, out int CalendarShift)
        {
            NumOrder = "";
            DateSeparator = "";
            CalendarShift = 0;

            String Country = ContextGlobals.gDefaultCountryCode;
            String Creditor = null;

            if (Result != null)
            {
                Country = ContextGlobals.GetCountry(Result);
                Creditor = ContextGlobals.GetCreditor(Result);
            }

            // A missing creditor becomes a fixed text so the creditor lookup still gets a non-null
            // key; when nothing matches it, the country lookup below decides.
            if (Creditor == null) Creditor = "No Creditor Found";

            Int32[] Entries = new Int32[0];
            if (CatDB4Context.ColumnExists("Master_DateFormat", "ID"))
            {
                Entries = ConvertTo.IntArray(
                   CatDB4Context.FullMatch("Master_DateFormat",
                      new Object[] { "ID" }, new Object[] { Creditor },
                      new Object[] { 3 }, 100000)
                );
                // GetUpperBound(0) is -1 for an empty array, so the country is tried only when no
                // creditor row matched.
                if (Entries.GetUpperBound(0) < 0)
                    Entries = ConvertTo.IntArray(
                       CatDB4Context.FullMatch("Master_DateFormat",
                          new Object[] { "ID" }, new Object[] { Country },
                          new Object[] { 3 }, 100000)
                    );
            }

            if (Entries.GetUpperBound(0) >= 0)
            {
                // When several rows match, only the first one is used.
                NumOrder = CatDB4Context.Select("Master_DateFormat", "NumOrder", Entries[0]);

                DateSeparator = CatDB4Context.Select("Master_DateFormat", "Separator", Entries[0]);

                String CalendarShiftStr = CatDB4Context.Select("Master_DateFormat", "CalendarShift", Entries[0]);
                if (CalendarShiftStr != null)
                {
                    CalendarShiftStr = CalendarShiftStr.Trim();
                    // Blank or whitespace keeps the shift at 0. Text such as " -5 " trims to -5,
                    // and text that is not a 16-bit integer makes Convert.ToInt16 throw.
                    if (CalendarShiftStr.Length > 0) CalendarShift = Convert.ToInt16(CalendarShiftStr);
                }
            }
        }


        /// <summary>
        /// Builds the search settings as a DGraph, runs the finder chosen by reco index or alias,
        /// adds each parseable date from 1900 on, and returns the raw results.
        /// </summary>
        object[] Init(Pages Dft, RID Result, CDictionary<String, int> MonthMapping)
        {
            DGraph Cfg = new DGraphClass();
            String NumOrder;
            String DateSeparator;
            Prepare(Result, out NumOrder, out DateSeparator, out this.CalendarShift);

            DNode GenericConfig = Externals.CIDContextConfig("Dates");
            String RecoPrefix = null;
            if (GenericConfig != null) RecoPrefix = GenericConfig.get_Attribute("ClassifierPrefix");

            String ClassifierName = Externals.GetClassifierFromPrefix(RecoPrefix);
            Int32 RecoIndex = 0;
            // If the classifier is not among the reco names, index 0 is used and the current reco
            // name stays unchanged.
            if (RecoText.RecoNames.Contains(ClassifierName))
            {
                RecoText.CurrentRecoName = ClassifierName;
                RecoIndex = RecoText.RecoNames.IndexOf(ClassifierName);
            }

            Finder DftFinder = Dft.GetRecoTextFinderObj(RecoIndex);
            // A non-empty alias overrides the index chosen above and picks the finder by its
            // display name.
            if (!string.IsNullOrEmpty(RecoText.CurrentRecoAlias))
                DftFinder = Dft.GetTextFinderByDispName(RecoText.CurrentRecoAlias);

            modDebug.log_debug("DateFinder.Init", "### GetRecoTextFinderObj ###");
            if (MonthMapping != null) if (MonthMapping.Count > 0)
                {
                    DNode MonthList = Cfg.CreateChild("Months", true);
                    foreach (String Name in MonthMapping.Keys)
                    {
                        // Month numbers are padded to two digits, e.g. a mapping "Dec" -> 12 gives
                        // node Month_12 with value Dec, and 3 gives Month_03.
                        String CfgName = "Month_" + MonthMapping[Name].ToString("D2");
                        MonthList.CreateChild(CfgName, false).SetValueString(Name);
                    }
                }
            modDebug.log_debug("DateFinder.Init", "### Preparing CFG for date search ###");
            if (DateSeparator.Length > 0)
            {
                // Each character of the separator string becomes its own Separator node, e.g. "./"
                // yields "." and "/".
                for (int i = 0; i < DateSeparator.Length; i++)
                    Cfg.CreateChild("Separator", false).SetValueString(DateSeparator.Substring(i, 1));
            }
            if (NumOrder.Length > 0) Cfg.CreateChild("DateOrdering", false).SetValueString(NumOrder);
            Cfg.CreateChild("AllowLeadingYears", true).SetValueBool(true);
            modDebug.log_debug("DateFinder.Init", "### call DftFinder.SearchDates(DateCfg) ###");
            Object[] Dates = DftFinder.SearchDates(Cfg);
            modDebug.log_debug("DateFinder.Init", "### " + Dates.GetUpperBound(0) + " dates found ###");
            // Unlike AddPage, no page or top filter applies here, and the returned array still
            // holds every result, including those skipped.
            foreach (Object d in Dates)
            {
                DateTime Date;
                ITxtBox Dft1 = (ITxtBox)d;
                String Content = Dft1.InternalFormat;
                if (!DateTime.TryParse(Content, out Date)) continue;
                if (Date.Year < 1900) continue;
                Add(new DateClass((ITxtBox)d, CalendarShift, RecoText));
            }

            return Dates;

        }

        /// <summary>
        /// Builds the same settings as XML for DateSearch and returns its matches without adding
        /// anything; the constructors filter and add them afterwards.
        /// </summary>
        BRAROZO.X4D.CAT.Extended.CaptureCollection Init(FreeText FT, RID Result, CDictionary<String, int> MonthMapping)
        {
            XElement cfgRoot = new XElement("Root");
            XElement UseDefaultMonths = new XElement("UseDefaultMonths");
            cfgRoot.Add(UseDefaultMonths);
            // XElement.Add with a bool writes the text true, so the element reads
            // <UseDefaultMonths>true</UseDefaultMonths>.
            UseDefaultMonths.Add(true);

            XElement ForceNameSeparators = new XElement("ForceNameSeparators");
            cfgRoot.Add(ForceNameSeparators);
            ForceNameSeparators.Add(false);

            String NumOrder;
            String DateSeparator;
            // Sets this.CalendarShift as a side effect, which the constructors need before
            // AddPage.
            Prepare(Result, out NumOrder, out DateSeparator, out this.CalendarShift);

            // Store the reco name from classifier in freetext object for future use
            DNode GenericConfig = Externals.CIDContextConfig("Dates");
            String RecoPrefix = null;
            if (GenericConfig != null) RecoPrefix = GenericConfig.get_Attribute("ClassifierPrefix");
            // Set the current reco to the field specfic one
            RecoText.SetRecoFromPrefix(RecoPrefix);

            String ClassifierName = Externals.GetClassifierFromPrefix(RecoPrefix);

            BRAROZO.X4D.CAT.Extended.DateSearch DftFinder = new BRAROZO.X4D.CAT.Extended.DateSearch();

            modDebug.log_debug("DateFinder.Init", "### GetRecoTextFinderObj ###");
            if (MonthMapping != null) if (MonthMapping.Count > 0)
                {
                    // Month names go under one Months element, e.g.
                    // <Months><Month_03>Mar</Month_03></Months> for a mapping "Mar" -> 3.
                    XElement Months = new XElement("Months");
                    cfgRoot.Add(Months);
                    foreach (String Name in MonthMapping.Keys)
                    {
                        String CfgName = "Month_" + MonthMapping[Name].ToString("D2");
                        XElement MonthTmp = new XElement(CfgName);
                        Months.Add(MonthTmp);
                        MonthTmp.Add(Name);
                    }
                }
            modDebug.log_debug("DateFinder.Init", "### Preparing CFG for date search ###");
            if (DateSeparator.Length > 0)
            {
                // One Separator element is added per character of the separator string.
                for (int i = 0; i < DateSeparator.Length; i++)
                {
                    XElement Sep = new XElement("Separator");
                    cfgRoot.Add(Sep);
                    Sep.Add(DateSeparator.Substring(i, 1));
                }
            }
            if (NumOrder.Length > 0)
            {
                XElement NO = new XElement("DateOrdering");
                cfgRoot.Add(NO);
                NO.Add(NumOrder);
            }
            modDebug.log_debug("DateFinder.Init", "### call BRAROZO.X4D.CAT DateFinder with current configuration ###");

            // The tree goes over as a single XML string, e.g.
            // <Root><UseDefaultMonths>true</UseDefaultMonths><ForceNameSeparators>false</ForceNameSeparators><Separator>.</Separator></Root>.
            DftFinder.SetConfiguration(cfgRoot.ToString());
            return DftFinder.Match(FT);

        }



    }
}
