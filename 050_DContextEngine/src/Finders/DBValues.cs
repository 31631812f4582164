/*
 * Looks up rows of a database table in the recognized free text and collects each accepted hit as
 * a reco item. GetCATConfig reads a region template's CAT settings into a table name, a value
 * column, groups of key columns and filter entries, which the constructors hand to AddPage, either
 * once per page or for a single page. AddPage loads the data set, runs one CAT simple search per
 * key group and keeps only captures whose columns all hit the same row on the requested page
 * within the deviation limits. Afterwards it calls AdjustLineNumbers and drops overlapping items
 * of that page.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using System.Web;
using System.Drawing;


using Zendelor.DRID.Interop;
using Zendelor.DCID.Interop;
using Zendelor.DCore.Interop;
using Zendelor.LibDGraph2.Interop;

using CATFreeText=BRAROZO.X4D.CAT.FreeText;
using CATSearch=BRAROZO.X4D.CAT.Search;
using CATDatabase=BRAROZO.X4D.CAT.Database;
using CATRegularExpressions = BRAROZO.X4D.CAT.RegularExpressions;
using CATInternal=BRAROZO.X4D.CAT.Internal;

using DB = BRAROZO.X4D.CAT.Database;

namespace DContextEngine.Finders
{
  class DBValues : RecoItems 
  {

    /// <summary>
    /// Page selects which page's captures are kept, and Top is the smallest top coordinate the
    /// first capture may have. Hits from every key group are gathered in AddItems and only added
    /// after all groups were searched, so an exception during any search leaves the collection
    /// unchanged.
    /// </summary>
    private void AddPage(int Page, int Top, string Table, string ValueColumn, List<Conjunctions> KeyColumns, List<string> CheckColumns, RID ResultRid)        
        
    {
      DB.DataSet ds = new DB.DataSet();
      string myBaseDir = CatDB4Context.BaseDirectory;
      // An empty base directory stops the whole lookup with an exception before any search runs.
      if (string.IsNullOrEmpty(myBaseDir)) throw new Exception("Master data not found. Master data base is not configured or in old master data mode!");

      // A mapping.db file in the base directory is preferred and loaded for the configured table
      // names only; without it, the whole directory is loaded.
      string mappingDB = string.Format(@"{0}\mapping.db", myBaseDir);
      if (System.IO.File.Exists(mappingDB)) {
        ds.LoadFromFile(mappingDB, CatDB4Context.TableNames);
      } else {
        ds.LoadFromDirectory(myBaseDir);
      }

      List<IRecoItem> AddItems = new List<IRecoItem>();

      foreach (Conjunctions myConjunctions in KeyColumns)
      {
          // The free text is switched to the group's classifier only when that classifier is
          // known; otherwise the current one stays and a warning is logged. The switch is not
          // reset after the group, so a following group whose classifier is unknown is searched
          // with this one.
          string currentRecoName = Externals.GetClassifierFromPrefix(myConjunctions.ClassifierPrefix);
          if (RecoText.CurrentRecoName != currentRecoName)
              if (RecoText.RecoNames.Contains(currentRecoName))
                  RecoText.CurrentRecoName = currentRecoName;
              else
                  modDebug.log_debug2("DBValues.AddPage", "Warning: FreeText contains no classifier " + currentRecoName + ", using " + RecoText.CurrentRecoName);

          // One configuration per key group: trigram scanning over the free text, with a simple
          // lookup against Table to which each conjunction item adds a column.
          CATSearch.Configuration SearchConf = new CATSearch.Configuration();
            SearchConf.SearchArea = new CATFreeText.Region();
            SearchConf.SearchArea.AddExcludingRectangle(new Rectangle(0, 0, RecoText.Pages[0].Width, RecoText.Pages[0].Height));
            SearchConf.SearchArea.Capturing = CATFreeText.CapturingMode.SubEntries;
          SearchConf.DocSearchMode = CATSearch.ScanMode.Trigram;
          SearchConf.SimpleLookup = new CATSearch.TableSearch(Table);

        foreach (ConjunctionItem Ci in myConjunctions)
        {
          // Negated items become excluding columns; no column is marked as a key column, and the
          // gap size is set high for every column.
          CATSearch.ColumnConfig CSearch = SearchConf.SimpleLookup.Add(Ci.Column);

          CSearch.IsKeyColumn = false;
          CSearch.Excluding = Ci.Negated;
          CSearch.Options.MaxGapSize = 1000;

          // A limit of zero or less leaves the engine's own deviation setting in place; a rate and
          // an absolute limit may both be set.
          if (Ci.MaxDeviationRate > 0) CSearch.Options.MaxDeviation.Percent = Ci.MaxDeviationRate;
          if (Ci.MaxDeviation > 0) CSearch.Options.MaxDeviation.Total = Ci.MaxDeviation;

          // IgnoredChars are skipped in the input while matching, and LeadingChars are trimmed
          // from its left side.
          if (!String.IsNullOrEmpty(Ci.IgnoredChars))
          {
            BRAROZO.X4D.CAT.CharSet cs = new BRAROZO.X4D.CAT.CharSet();
            cs.SimpleString = Ci.IgnoredChars;
            CSearch.Options.IgnoreInputCharacters = cs;
          }

          if (!String.IsNullOrEmpty(Ci.LeadingChars))
          {
            BRAROZO.X4D.CAT.CharSet cs = new BRAROZO.X4D.CAT.CharSet();
            cs.SimpleString = Ci.LeadingChars;
            CSearch.Options.TrimLeft = cs;
          }

          if (!String.IsNullOrEmpty(Ci.RegExp)) CSearch.Options.FilterRegex = Ci.RegExp;

          // The existence check goes to CatDB4Context while the values are read from the loaded
          // data set; every non-empty value in the table's first column becomes a replacement
          // class for this column.
          if (CatDB4Context.TableExists("cxkCharacterClasses"))
          {
            DB.Table t = ds.Tables["cxkCharacterClasses"];
            for (int i = 0; i < t.Columns[0].Values.Count; i++)
            {
              string Buffer = t.Columns[0].Values[i].ToString();
              if (String.IsNullOrEmpty(Buffer)) continue;
              CSearch.Options.Replacements.ReplacementClasses.Add(Buffer);
            }
          }
          // A fixed replacement class is appended after the table-driven ones for every column.
          CSearch.Options.Replacements.ReplacementClasses.Add("1Il");
          // Word boundaries are required on each side unless the item's ignore flag for that side
          // is set.
          if (Ci.IgnoreLeftBorders) CSearch.Options.Boundaries.Start = CATFreeText.Boundary.None;
          else CSearch.Options.Boundaries.Start = CATFreeText.Boundary.Word;

          if (Ci.IgnoreRightBorders) CSearch.Options.Boundaries.Stop = CATFreeText.Boundary.None;
          else CSearch.Options.Boundaries.Stop = CATFreeText.Boundary.Word;

          CSearch.Options.MinimalKeyLength = 1;
        }

        SearchConf.SimpleLookup.VerticalLines = 4;

        // Filter entries have the form Column≡Value, and parts after a second separator are
        // ignored. A value in double quotes is used literally with its quotes trimmed, so
        // Country≡"DE" filters Country on DE; any other value names a region of ResultRid whose
        // text is used. Entries without the separator, or naming a missing region, are skipped.
        foreach (string myBuffer in CheckColumns)
        {
          if (String.IsNullOrEmpty(myBuffer)) continue;
          string[] co = myBuffer.Split(new char[] { '≡' });
          if (co.Count() < 2) continue;
          string Column = co[0];
          string Value = co[1];
          string NewValue = "";
          if (Value.StartsWith("\"")) NewValue = Value.Trim(new char[] { '"' });
          else
          {
            if (!ResultRid.Regions.get_ItemExists(Value)) continue;
            NewValue = ((Zendelor.DRID.Interop.IField)ResultRid.Regions.get_Item(Value)).Value.Text;
          }
          SearchConf.SimpleLookup.Add(Column, NewValue);
        }

        // The search area always takes the size of the first page, whichever page is being
        // processed.
        SearchConf.SearchArea = new CATFreeText.Region(new Rectangle(0, 0, RecoText.Pages[0].Width, RecoText.Pages[0].Height));

        // The search runs over the whole free text with the loaded data set; a group without
        // capture stacks adds nothing.
        CATSearch.SimpleSearchResult v = CATSearch.Engine.DoSimpleSearches(SearchConf, RecoText.FreeText, ds);
        if (v.CaptureStacks.Count == 0) continue;

        foreach (CATSearch.CaptureStack vv in v.CaptureStacks)
        {
          CATSearch.CaptureCollection vvv = vv.Captures;
          // The first capture belongs to the group's first column and sets the row, the page and
          // the line of the item.
          CATSearch.Capture vvvv = vvv[0];
          int InitIndex;
          Rectangle BoundingRect;
          bool CantAdd;
          string Value;
          double Deviation;
          string RowValue;
          int vpos;
          bool StartsAtSegment;
          IRecoItem Buffer;

          // Captures whose box starts above Top are skipped.
          if (vvvv.BoundingBox.Top < Top) continue;

          InitIndex = vvvv.Index;
          BoundingRect = vvvv.BoundingBox;
          CantAdd = false;

          // For every further column, its RegExp is tested against the table cell in the row of
          // the first capture, the bounding box grows to include that column's capture, and the
          // capture must point to the same row index. Any failure drops the whole stack.
          for (int k = 1; k < myConjunctions.Count; k++)
          {
            if (myConjunctions[k].RegExp.Length > 0)
            {
              Regex r = RegBase.Expression(myConjunctions[k].RegExp);
              string value = ds.Tables[Table].Columns[myConjunctions[k].Column][vvvv.Index].ToString();
              Match m = r.Match(value);
              if (!m.Success)
              {
                CantAdd = true;
                break;
              }
            }
            BoundingRect = Rectangle.Union(BoundingRect, vvv[k].BoundingBox);
            if (InitIndex != vvv[k].Index) { CantAdd = true; break; }
          }

          if (CantAdd) continue;  // not all Columns match, may cause overlaying results

          // The search covers all pages, so captures from other pages are only dropped here.
          if (vvvv.PageIndex != Page) continue;

          // Value is the key cell of the matched row. Its distance to the captured text is checked
          // first as an absolute count and then as a percentage of Value's length. Example: a
          // distance of 1 on a four-character Value gives 25, which exceeds a rate limit of 20
          // unless the captured text contains Value unchanged.
          Value = ds.Tables[Table].Columns[myConjunctions[0].Column][InitIndex].ToString();
          Deviation = ContextGlobals.LevenshteinValue(Value, vvvv.Value);
          if (myConjunctions[0].MaxDeviation > 0)
            if (Deviation > myConjunctions[0].MaxDeviation) continue;  // too high deviation

          // An empty key cell is skipped, which also keeps the percentage from dividing by zero.
          if (Value.Length == 0) continue;
          Deviation = Deviation * 100 / Value.Length;
          if (myConjunctions[0].MaxDeviationRate > 0)
            if (Deviation > myConjunctions[0].MaxDeviationRate)
              if (!vvvv.Value.Contains(Value)) continue;  // too high deviation

          // RowValue, the ValueColumn cell of the matched row, is the item's result value; vpos is
          // the capture's character offset from the start of its line.
          RowValue = ds.Tables[Table].Columns[ValueColumn][InitIndex].ToString();
          vpos = vvvv.CharIndex - RecoText.Pages[vvvv.PageIndex].Lines[vvvv.LocalLineIndex].CharIndex;
          StartsAtSegment = vvvv.StartsAtSegment;

          // For a single-column group whose capture does not start a segment, the walk goes back
          // over the characters before it while they are leading characters; if it stops at a tab
          // or a line break, the capture counts as starting a segment. Example: tab, '*', '*',
          // then the match, with LeadingChars "*" gives true.
          if ((!StartsAtSegment) && (myConjunctions.Count == 1))
          {
              if (myConjunctions[0].LeadingChars.Length > 0) {
                  int pos = vvvv.CharIndex - 1;
                  CATFreeText.FuzzyChar fuzz = RecoText.GetFuzzyChar(pos);
                  while (myConjunctions[0].LeadingChars.Contains(fuzz.Value)) {
                      pos--;
                      fuzz = RecoText.GetFuzzyChar(pos);
                  }
                  if (fuzz.Value == "\t") StartsAtSegment = true;
                  if (fuzz.Value == "\n") StartsAtSegment = true;
              }
          }

          Buffer = new RecoItemClass(RowValue, Value, vvvv.Value,
            Page, vvvv.LocalLineIndex, vpos, StartsAtSegment, vvvv.EndsAtSegment,
            BoundingRect, vvvv.Index, vvvv.Deviation);
          AddItems.Add(Buffer);
        }
      }


      foreach (IRecoItem myBuffer in AddItems)
      {
        Add(myBuffer);
      }

      // The data set is released before the page is post-processed, which only uses the collected
      // items.
      ds.Dispose();

      // Line numbers are adjusted before filtering because the filter groups items by Line.
      // Exceptions from either step are caught and ignored, so the items added above remain.
      try {
        AdjustLineNumbers(Page);
        FilterOverlappingItems(Page);
      } catch (Exception) {
        //so what?
      }
    }


    /// <summary>
    /// Within each line of the page, pairs of items are compared in order. When one box contains
    /// the other, the inner item is deleted regardless of quality; when boxes only intersect, the
    /// one with lower MatchQuality is deleted, and equal qualities keep both. After each deletion
    /// the scan restarts on the reduced line until a full pass finds nothing. Example: if A
    /// contains B and B overlaps a better C, B goes first, then A and C are compared.
    /// </summary>
    private void FilterOverlappingItems(int Page) {
      Dictionary<int, List<IRecoItem>> itemsPerLine = new Dictionary<int, List<IRecoItem>>();
      foreach (IRecoItem item in this) {
        if (item.Page != Page) continue;
        int line = item.Line;
        if (!itemsPerLine.ContainsKey(line)) itemsPerLine.Add(line, new List<IRecoItem>());
        itemsPerLine[line].Add(item);
      }

      List<IRecoItem> itemsToDelete = new List<IRecoItem>();

      foreach (List<IRecoItem> lineItems in itemsPerLine.Values) {
        if (lineItems.Count < 2) continue;
        IRecoItem itemToDelete = null;
        while (true) {
          for (int i = 0; i < lineItems.Count; i++) {
            for (int j = i + 1; j < lineItems.Count; j++) {
              IRecoItem itemA = lineItems[i];
              IRecoItem itemB = lineItems[j];
              if (itemA.BoundingBox.Contains(itemB.BoundingBox)) {
                itemToDelete = itemB;
                break;
              }

              if (itemB.BoundingBox.Contains(itemA.BoundingBox)) {
                itemToDelete = itemA;
                break;
              }

              Rectangle r = Rectangle.Intersect(itemA.BoundingBox, itemB.BoundingBox);
              if (r.IsEmpty) continue;

              if (itemA.MatchQuality > itemB.MatchQuality) itemToDelete = itemB;
              if (itemB.MatchQuality > itemA.MatchQuality) itemToDelete = itemA;

              if (itemToDelete != null) break;
            }
            if (itemToDelete != null) break;
          }
          if (itemToDelete == null) break;
          itemsToDelete.Add(itemToDelete);
          lineItems.Remove(itemToDelete);
          itemToDelete = null;
        }
      }

      foreach (IRecoItem item in itemsToDelete) this.Remove(item);

    }

    /// <summary>
    /// Builds items for every page with no top limit; Clear runs first, so the collection holds
    /// only this lookup's results.
    /// </summary>
    public DBValues(CFreeText RecoText, string Table, string ValueColumn, List<Conjunctions> KeyColumns, List<string> CheckColumns, RID ResultRid)
      : base(RecoText)
    {
        Clear();
        for (int i = 0; i < RecoText.Pages.Count; i++) AddPage(i, 0, Table, ValueColumn, KeyColumns, CheckColumns, ResultRid);
    }

    /// <summary>
    /// Builds items for one page, keeping only captures whose first box starts at or below Top.
    /// </summary>
    public DBValues(CFreeText RecoText, int Page, int Top, string Table, string ValueColumn, List<Conjunctions> KeyColumns, List<string> CheckColumns, RID ResultRid)
      : base(RecoText)
    {
        Clear();
        AddPage(Page, Top, Table, ValueColumn, KeyColumns, CheckColumns, ResultRid);
    }

      /// <summary>
      /// Every two hex digits form one byte, and the bytes are decoded with the given encoding.
      /// With Encoding.Unicode, four digits make one character, low byte first, so 41002A00 gives
      /// A*. A null input throws on Length, and an empty one gives an empty string.
      /// </summary>
      private static String ConvertHexToString(String hexInput, System.Text.Encoding encoding)
      {
          int numberChars = hexInput.Length;
          byte[] bytes = new byte[numberChars / 2];
          for (int i = 0; i < numberChars; i += 2)
          {
              bytes[i / 2] = Convert.ToByte(hexInput.Substring(i, 2), 16);
          }

          return encoding.GetString(bytes);
      }

    /// <summary>
    /// Returns false when the region template has no CAT function, no XCONTEXT node, no
    /// SEARCHCOLUMNS node or no ITEM collection. KeyColumns is cleared, while CheckColumns is only
    /// appended to. When filter items exist, the result is true; otherwise it is true only if
    /// SEARCHCOLUMNS had any ITEM node, even one that produced no group.
    /// </summary>
    internal static bool GetCATConfig(string RegionName, out string TableName, out string ValueColumn, List<Conjunctions> KeyColumns, List<string> CheckColumns)
    {
      TableName = null;
      ValueColumn = null;
      KeyColumns.Clear();

      IRegionTemplate rt = Externals.CIDRegionTemplate(RegionName);

      if(rt.ValidationScheme.CATFunction == null) return false;

      // The CAT function's first parameter names the table, and the second names the column whose
      // cell becomes an item's value.
      TableName = rt.ValidationScheme.CATFunction.Parameters[0].Value;
      ValueColumn = rt.ValidationScheme.CATFunction.Parameters[1].Value;
      DGraph d = rt.get_CustomNode("XCONTEXT");
      if (d == null) return false;

      DNode TableColumns = d.GetDescendant("SEARCHCOLUMNS");
      if (TableColumns == null) return false;

      DNodeCollection TableColumnsCol = TableColumns.GetDescendants("ITEM");
      if (TableColumnsCol == null) return false;

      foreach (DNode Item in TableColumnsCol)
      {
        string ColumnBuffer = Item.get_Attribute("ColumnName");
        string ClPrefix = Item.get_Attribute("ClassifierPrefix");
        // Items without a classifier prefix use the global default.
        if (String.IsNullOrEmpty(ClPrefix)) ClPrefix = ContextGlobals.gClassifierPrefix;
        Conjunctions newConjunctions = new Conjunctions(ClPrefix);
        // Segment borders are ignored on both sides unless the region is a table column;
        // per-column attributes can override each side.
        bool IgnoreLeft = !rt.IsTableColumn;
        bool IgnoreRight = IgnoreLeft;
        // A name in parentheses, such as (Name), refers to a conjunction defined for the table.
        // Each child node becomes one item with its own Negation, and its options come from the
        // descendant of this ITEM that carries the child's name, with empty defaults when there is
        // none.
        if (ColumnBuffer.StartsWith("("))
        {
          ColumnBuffer = ColumnBuffer.Trim(new char[] { '(' }).Trim(new char[] { ')' });
          DNode Conj = Externals.GetConjuctionFromCID(TableName, ColumnBuffer);
          // An unknown conjunction is skipped, and the whole ITEM with it.
          if (Conj == null) continue;
          foreach (DNode ChildItem in Conj.Children)
          {
            string Column = ChildItem.Name;
            IgnoreLeft = !rt.IsTableColumn;
            IgnoreRight = IgnoreLeft;
            string bufNeg = ChildItem.get_Attribute("Negation");
            bool Negation;
            // A missing or unparsable Negation attribute means not negated.
            if (!bool.TryParse(bufNeg, out Negation)) Negation = false;

            DNode ColItem = Item.GetDescendant(Column);
            string IgnoredChars = "";
            string LeadingChars = "";
            string RegExp = "";
            string Dist = "";

            if (ColItem != null)
            {
                IgnoredChars = ConvertHexToString(ColItem.get_Attribute("IgnoredChars"), Encoding.Unicode);
                LeadingChars = ConvertHexToString(ColItem.get_Attribute("LeadingChars"), Encoding.Unicode);
                RegExp = Externals.CIDRegExp(ColItem.get_Attribute("RegExp"));
                Dist = ColItem.get_Attribute("Distance");

                string Buffer = ColItem.get_Attribute("IgnoreLeftSegmentBorders");
                string Buffer2 = ColItem.get_Attribute("IgnoreRightSegmentBorders");
                // A non-empty value that is not a boolean makes bool.Parse throw, which ends the
                // whole configuration read.
                if (!string.IsNullOrEmpty(Buffer)) IgnoreLeft = bool.Parse(Buffer);
                if (!string.IsNullOrEmpty(Buffer2)) IgnoreRight = bool.Parse(Buffer2);
            }
            newConjunctions.Add(new ConjunctionItem(Column, Negation, RegExp, Dist, LeadingChars, IgnoredChars, IgnoreLeft, IgnoreRight));
          }
        }
        else
        {
            // A plain column name yields a group of one item, which is never negated.
            string IgnoredChars = ConvertHexToString(Item.get_Attribute("IgnoredChars"), Encoding.Unicode);
            string LeadingChars = ConvertHexToString(Item.get_Attribute("LeadingChars"), Encoding.Unicode);
          string RegExp = Externals.CIDRegExp(Item.get_Attribute("RegExp"));
          string Dist = Item.get_Attribute("Distance");
          string Buffer = Item.get_Attribute("IgnoreLeftSegmentBorders");
          string Buffer2 = Item.get_Attribute("IgnoreRightSegmentBorders");
          if (!string.IsNullOrEmpty(Buffer)) IgnoreLeft = bool.Parse(Buffer);
          if (!string.IsNullOrEmpty(Buffer2)) IgnoreRight = bool.Parse(Buffer2);
          newConjunctions.Add(new ConjunctionItem(ColumnBuffer, false, RegExp, Dist, LeadingChars, IgnoredChars, IgnoreLeft, IgnoreRight));
        }
        // Groups left empty are not added.
        if (newConjunctions.Count > 0) KeyColumns.Add(newConjunctions);
      }

      DNode FilteringCol = d.GetDescendant("FILTERCOLUMNS");
      bool bRet = (TableColumnsCol.Count > 0);
      if (FilteringCol == null) return bRet;
      DNodeCollection FilteringColCol = FilteringCol.GetDescendants("ITEM");
      if (FilteringColCol == null) return bRet;
      if (FilteringColCol.Count == 0) return bRet;

      foreach (DNode Item in FilteringColCol)
      {
        string FilterColumn = Item.get_Attribute("VALUE");
        // Values are HTML-decoded, so an entity in the configuration becomes its character;
        // AddPage reads each entry in the Column≡Value form and skips others.
        FilterColumn = HttpUtility.HtmlDecode(FilterColumn);
        CheckColumns.Add(FilterColumn);
      }

      return true;
    }
  }
}
