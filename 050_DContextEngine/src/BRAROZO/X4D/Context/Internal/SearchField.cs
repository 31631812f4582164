/*
 * Runs the configured searches on a SuperDoc for the context engine and turns their hits into
 * recognition items. The controller given to Init supplies the SF2 engine through an extended
 * property, the client configuration and the CID region templates, so Init must run before any
 * other member. Every lookup by search name goes through Searches, which asks the engine for its
 * defined searches on each read. ExecuteSF2Search dispatches by search type. Column-value and
 * key-value searches read XML from the region template's SF2 node, run the CAT simple search over
 * a FreeText of the document and a dataset from the CatDB4Context directory, and filter the
 * captures with a table's NLIST column. The regular-expression and helper methods build
 * configurations, run caller patterns, or read patterns and classifier prefixes from the engine's
 * stored configuration.
 */
using System;
using System.Drawing;
using System.Xml;
using System.Linq;
using System.Collections.Generic;
using System.Runtime.InteropServices;

using Zendelor.DCore.Interop;
using Zendelor.DCat.Interop;
using Zendelor.DRID.Interop;
using DContextEngine;
using DContextEngine.Finders;
using BRAROZO.X4D.CAT;
using BRAROZO.X4D.SearchField2.Interface;
using Zendelor.LibDGraph2.Interop;
using Zendelor.DCID.Interop;

namespace BRAROZO.X4D.Context.Internal
{
  internal static class SearchField
  {
    /// <summary>
    /// Set only by Init. Every other member dereferences it, so a call before Init throws
    /// NullReferenceException.
    /// </summary>
    private static Controller CoreApplication = null;
    private static string LastClientName = null;

    /// <summary>
    /// Resolved from the controller on each access. The `as` cast yields null when the property is
    /// missing or has another type, so the caller's first engine call would then fail.
    /// </summary>
    private static ISF2Engine Engine
    {
      get
      {
        return CoreApplication.ExtendedProperty["AE::SearchField2"] as ISF2Engine;
      }
    }

    /// <summary>
    /// Builds a new name-keyed dictionary on every get, so each read queries the engine again.
    /// Dictionary.Add throws ArgumentException if two defined searches share a name.
    /// </summary>
    internal static Dictionary<string, SearchDescriptor> Searches
    {
      get
      {
        LastClientName = CoreApplication.Config.ClientName;
        var tSearches = Engine.GetDefinedSearches();
        var theSearches = new Dictionary<string, SearchDescriptor>();
        foreach (var SearchDescriptor in tSearches)
        {
          theSearches.Add(SearchDescriptor.Name, SearchDescriptor);
        }
        return theSearches;
      }
    }

    internal static void Init(Controller App)
    {
      CoreApplication = App;
    }
    #region AE3000

    /// <summary>
    /// Upcasts each key-value item so key-value results fit the IRecoItem list that
    /// ExecuteSF2Search returns. Order and count are kept.
    /// </summary>
    private static List<IRecoItem> BuildGeneralizedList(List<IKeyValueItem> ComplexItems)
    {
      var returnList = new List<IRecoItem>();
      for (int i = 0; i < ComplexItems.Count; i++)
        returnList.Add(ComplexItems[i]);
      return returnList;
    }

    /// <summary>
    /// Runs a SetOfAssignedColumnValues search and returns one item per surviving capture. It
    /// returns an empty list when the name is unknown, the search has another type, or the
    /// configuration has no CID.
    /// </summary>
    private static List<IRecoItem> ExecuteColumnSearch(string SearchName, SuperDoc SuperDoc)
    {
      // check input
      var allSearches = Searches.Values.ToList();
      SearchDescriptor searchDescriptor = null;
      // The first entry with the matching name decides the result. If its type is not column
      // values, the loop breaks with searchDescriptor still null and an empty list is returned.
      foreach (var search_iter in allSearches)
      {
        if (search_iter.Name != SearchName)
          continue;
        if (search_iter.Type != SearchType.SetOfAssignedColumnValues)
          break;
        searchDescriptor = search_iter;
        break;
      }
      var FoundWords = new List<IRecoItem>();
      if (searchDescriptor == null)
        return FoundWords;

      // get configuration
      var CID = CoreApplication.Config.CID;
      if (CID == null)
        return FoundWords;

      // The region template, its SF2 custom node and the CONFIG/SC_COLUMN descendant are used
      // without checks. The node value must parse as XML with a Root element.
      var RegionTemplate = CID.RegionTemplates[SearchName];
      var Graph = RegionTemplate.CustomNode["SF2"];
      var ConfigNode = Graph.Root.GetDescendant("CONFIG/SC_COLUMN");
      var node = (DNode)ConfigNode;
      var document = new XmlDocument();
      document.LoadXml(node.Value.ToString());
      var root = document.SelectSingleNode("Root");

      // The configuration receives the whole Root element, so the engine runs every SimpleSearch
      // in it. TableName below comes from the first SimpleSearch only.
      var aConfig = new BRAROZO.X4D.CAT.Search.Configuration();
      aConfig.SetConfiguration(root.OuterXml);

      string TableName = null;
      var xpathStr = "Search/SimpleSearch";
      var listSimpleSearch = root.SelectNodes(xpathStr);
      var xmlSimpleSearch0 = listSimpleSearch[0];
      var type = xmlSimpleSearch0.SelectSingleNode("Type");
      var xmlColumnSearch = xmlSimpleSearch0.SelectSingleNode("ColumnSearch");
      var xmlSimpleSearch0_1 = xmlSimpleSearch0.FirstChild;
      // A table name is read only when the first SimpleSearch has a ColumnSearch child and a Type
      // of exactly "Column". Otherwise TableName stays null and no NLIST filtering takes place.
      if (xmlColumnSearch != null)
        if (type.InnerText == "Column")
        {
          var xmlTable = xmlColumnSearch.SelectSingleNode("Table");
          TableName = xmlTable.InnerText;
        }

      // build FreeText
      var FT = Externals.FreeText.FromSD(SuperDoc);
      // CatDB4Context is initialised with the controller before its BaseDirectory is read. The
      // dataset loaded from that directory is what the search looks up column values in.
      var tDataSet = new BRAROZO.X4D.CAT.Database.DataSet();
      CatDB4Context.Init(CoreApplication);
      var iDir = CatDB4Context.BaseDirectory;
      tDataSet.LoadFromDirectory(iDir);
      BRAROZO.X4D.CAT.Search.SimpleSearchResult SSR = null;
      try
      {
        SSR = BRAROZO.X4D.CAT.Search.Engine.DoSimpleSearches(aConfig, FT, tDataSet);
      }
      catch (Exception e)
      {
        var g = e.Message;
        throw;
      }


      BRAROZO.X4D.CAT.Database.Table theTable = null;
      BRAROZO.X4D.CAT.Database.Column NListColumn = null;
      // Without a table name or an NLIST column, theTable and NListColumn stay null and the
      // blacklist logic below never runs.
      if (!string.IsNullOrEmpty(TableName))
        theTable = tDataSet[TableName];

      if (theTable != null && theTable.ColumnExists("NLIST"))
        NListColumn = theTable.Columns["NLIST"];
      // Maps a capture's LineIndex to the captures whose matched row has non-empty NLIST text. A
      // later capture on the same LineIndex whose box intersects one of these is dropped.
      var Blacklist = new Dictionary<int, List<BRAROZO.X4D.CAT.Search.Capture>>();
      foreach (BRAROZO.X4D.CAT.Search.CaptureStack tix in SSR.CaptureStacks)
      {
        // Column searches use only the first capture of each stack.
        var ColumnCapture = tix.Captures[0];

        if (NListColumn != null)
          if (ColumnCapture.Index >= 0)
          {
            // NLIST is indexed by the capture's Index. A non-empty entry sends the capture to the
            // blacklist instead of the result.
            var noDeviationText = (string)NListColumn[ColumnCapture.Index];
            if (!string.IsNullOrEmpty(noDeviationText))
            {
              if (!Blacklist.Keys.Contains(ColumnCapture.LineIndex))
                Blacklist.Add(ColumnCapture.LineIndex, new List<BRAROZO.X4D.CAT.Search.Capture>());
              Blacklist[ColumnCapture.LineIndex].Add(ColumnCapture);
              // Walks backwards so RemoveAt never shifts an item that has not been visited yet. It
              // drops earlier items whose Line equals the capture's ColumnIndex and whose box
              // intersects the capture's box.
              for (int ij = FoundWords.Count - 1; ij >= 0; ij--)
              {
                var item_ij = FoundWords[ij];
                if (item_ij.Line != ColumnCapture.ColumnIndex)
                  continue;
                if (!item_ij.BoundingBox.IntersectsWith(ColumnCapture.BoundingBox))
                  continue;
                FoundWords.RemoveAt(ij);
              }
              // A blacklisted capture never becomes an item itself.
              continue;
            }
          }

        var blackListed = false;
        foreach (var keyval_iter in Blacklist)
        {
          var lineIndex_iter = keyval_iter.Key;
          if (lineIndex_iter != ColumnCapture.LineIndex)
            continue;
          foreach (var nieCapture_iter in keyval_iter.Value)
          {
            var niceBB = nieCapture_iter.BoundingBox;
            if (!niceBB.IntersectsWith(ColumnCapture.BoundingBox))
              continue;
            blackListed = true;
            break;
          }
          if (blackListed)
            break;
        }
        if (blackListed)
          continue;
        var Item = new RecoItemClass(ColumnCapture.Result, ColumnCapture.Result, ColumnCapture.Value, ColumnCapture.PageIndex,
          ColumnCapture.CommonLineIndex, ColumnCapture.Index, ColumnCapture.StartsAtSegment, ColumnCapture.EndsAtSegment,
           ColumnCapture.BoundingBox, ColumnCapture.Index, ColumnCapture.Deviation);
        FoundWords.Add(Item);
      }

      FT.Dispose();
      tDataSet.Dispose();
      return FoundWords;

    }

    /// <summary>
    /// Compares names exactly and case-sensitively, querying the engine once per call. A null name
    /// returns false.
    /// </summary>
    internal static bool IsSearched(string SearchName)
    {
      var allSearches = Searches.Values.ToList();
      foreach (var search_iter in allSearches)
      {
        if (search_iter.Name == SearchName)
          return true;
      }
      return false;
    }

    /// <summary>
    /// Template.Name must not be null, because ContainsKey throws ArgumentNullException on a null
    /// key.
    /// </summary>
    internal static bool IsSearched(IRegionTemplate Template)
    {

      return Searches.ContainsKey(Template.Name);

    }

    /// <summary>
    /// Reads Searches twice, once through IsSearched and once through the indexer, so the engine is
    /// queried twice per call.
    /// </summary>
    internal static bool IsSearchedByRegExp(IRegionTemplate Template)
    {
      if (!IsSearched(Template))
        return false;
      var SearchDescriptor = Searches[Template.Name];
      return SearchDescriptor.Type == SearchType.RegularExpression;
    }
    internal static bool IsSearchedByKeyValue(IRegionTemplate Template)
    {
      if (!IsSearched(Template))
        return false;
      var SearchDescriptor = Searches[Template.Name];
      return SearchDescriptor.Type == SearchType.KeyValue;
    }

    /// <summary>
    /// Returns null unless the first entry with this name is a regular-expression search. The
    /// template comes from Externals.CIDRegionTemplate, not CoreApplication.Config.CID, so there is
    /// no CID null check here.
    /// </summary>
    internal static BRAROZO.X4D.CAT.RegularExpressions.Options GetRXConfig(string SearchName)
    {
      var allSearches = Searches.Values.ToList();
      SearchDescriptor Descriptor = null;
      foreach (var search_iter in allSearches)
      {
        if (search_iter.Name != SearchName)
          continue;
        if (search_iter.Type != SearchType.RegularExpression)
          break;
        Descriptor = search_iter;
        break;
      }
      if (Descriptor == null)
        return null;
      var RegionTemplate = Externals.CIDRegionTemplate(SearchName);
      var Graph = RegionTemplate.CustomNode["SF2"];
      var ConfigNode = Graph.Root.GetDescendant("CONFIG/SC_RX");
      var node = (DNode)ConfigNode;
      var document = new XmlDocument();
      document.LoadXml(node.Value.ToString());
      var root = document.SelectSingleNode("Root");
      var theConfig = new BRAROZO.X4D.CAT.RegularExpressions.Options();

      return theConfig;
    }

    /// <summary>
    /// Runs a KeyValue search in which each capture stack pairs a key capture at [0] with a value
    /// capture at [1]. It returns one KeyValueItem per surviving pair, reduced to at most one pair
    /// per equal key.
    /// </summary>
    public static List<IKeyValueItem> ExecuteKeyValueSearch(string SearchName, SuperDoc SuperDoc)
    {
      // check input
      var allSearches = Searches.Values.ToList();
      SearchDescriptor searchDescriptor = null;
      foreach (var search_iter in allSearches)
      {
        if (search_iter.Name != SearchName)
          continue;
        if (search_iter.Type != SearchType.KeyValue)
          break;
        searchDescriptor = search_iter;
        break;
      }
      var FoundItems = new List<IKeyValueItem>();
      if (searchDescriptor == null)
        return FoundItems;

      var CID = CoreApplication.Config.CID;
      if (CID == null)
        return FoundItems;

      var RegionTemplate = CID.RegionTemplates[SearchName];
      var Graph = RegionTemplate.CustomNode["SF2"];
      var ConfigNode = Graph.Root.GetDescendant("CONFIG/SC_KEYVALUE");
      var node = (DNode)ConfigNode;
      var document = new XmlDocument();
      document.LoadXml(node.Value.ToString());
      var root = document.SelectSingleNode("Root");

      var aConfig = new BRAROZO.X4D.CAT.Search.Configuration();
      string TableName = null;
      var xpathStr = "Search/SimpleSearch";
      var listSimpleSearch = root.SelectNodes(xpathStr);
      var xmlSimpleSearch0 = listSimpleSearch[0];
      var type = xmlSimpleSearch0.SelectSingleNode("Type");
      var xmlColumnSearch = xmlSimpleSearch0.SelectSingleNode("ColumnSearch");
      var xmlSimpleSearch0_1 = xmlSimpleSearch0.FirstChild;
      if (xmlColumnSearch != null)
        if (type.InnerText == "Column")
        {
          var xmlTable = xmlColumnSearch.SelectSingleNode("Table");
          TableName = xmlTable.InnerText;
        }

      // Indexing [1] requires the configuration to hold at least two SimpleSearch entries. With
      // fewer, it throws ArgumentOutOfRangeException or returns null depending on the node list.
      var xmlSimpleSearch1_2 = listSimpleSearch[1];

      // build FreeText
      var FT = Externals.FreeText.FromSD(SuperDoc);
      var tDataSet = new BRAROZO.X4D.CAT.Database.DataSet();
      CatDB4Context.Init(CoreApplication);
      var iDir = CatDB4Context.BaseDirectory;
      tDataSet.LoadFromDirectory(iDir);
      // SimpleSearchList is read on the next line, so the configuration has to be set first.
      aConfig.SetConfiguration(root.OuterXml);

      BRAROZO.X4D.CAT.Search.SimpleSearchResult SSR =null;
      // Allowing duplicates on the second (value) search lets one value capture pair with several
      // keys. The dedup pass below then chooses among the pairs.
      aConfig.SimpleSearchList[1].AllowDuplicates = true;
      try
      {
        SSR = BRAROZO.X4D.CAT.Search.Engine.DoSimpleSearches(aConfig, FT, tDataSet);
      }
      catch (Exception e)
      {
        var g = e.Message;
        throw;
      }


      BRAROZO.X4D.CAT.Database.Table theTable = null;
      BRAROZO.X4D.CAT.Database.Column NListColumn = null;
      if (!string.IsNullOrEmpty(TableName))
        theTable = tDataSet[TableName];

      if (theTable != null && theTable.ColumnExists("NLIST"))
        NListColumn = theTable.Columns["NLIST"];

      // The first pass collects character positions covered by key captures whose NLIST entry is
      // non-empty. For example, a capture with CharIndex 120 and CharIndexBehind 127 adds
      // positions 120 through 126.
      var ignoreCharIndex = new HashSet<int>();
      foreach (BRAROZO.X4D.CAT.Search.CaptureStack tix in SSR.CaptureStacks)
      {
        var ColumnCapture = tix.Captures[0];
        var OtherCapture = tix.Captures[1];

        if (NListColumn != null)
          if (ColumnCapture.Index >= 0)
          {
            var noDeviationText = (string)NListColumn[ColumnCapture.Index];
            // The test is reversed from the second pass: here only captures with non-empty NLIST
            // text contribute positions.
            if (string.IsNullOrEmpty(noDeviationText))
              continue;
            var startIdx = ColumnCapture.CharIndex;
            var stopIdx = ColumnCapture.CharIndexBehind;
            for (int I = startIdx; I < stopIdx; I++)
              ignoreCharIndex.Add(I);
          }
      }

      foreach (BRAROZO.X4D.CAT.Search.CaptureStack tix in SSR.CaptureStacks)
      {
        var ColumnCapture = tix.Captures[0];
        var OtherCapture = tix.Captures[1];

        if (NListColumn != null)
          if (ColumnCapture.Index >= 0)
          {
            var noDeviationText = (string)NListColumn[ColumnCapture.Index];
            if (!string.IsNullOrEmpty(noDeviationText))
              continue;
          }
        // A key is dropped when its start or its CharIndexBehind lies in a collected span. With
        // span 120–126, a capture 110–120 is dropped because 120 is in the set, while a capture
        // 100–118 is kept.
        if (ignoreCharIndex.Contains(ColumnCapture.CharIndex))
          continue;
        if (ignoreCharIndex.Contains(ColumnCapture.CharIndexBehind))
          continue;
        // check no linebreak between the two captures
        if (ColumnCapture.CommonLineIndex +1 < OtherCapture.CommonLineIndex)
        {
          // test segment iter
          var BB = Rectangle.Union(ColumnCapture.BoundingBox, OtherCapture.BoundingBox);
          var TestSegments = FT.Pages[0].GetSegments(BB);
          bool StopItem = false;
          foreach (var Segment_iter in TestSegments)
          {
            if (Segment_iter.CommonLineIndex == ColumnCapture.CommonLineIndex)
              continue;
            if (Segment_iter.CommonLineIndex == OtherCapture.CommonLineIndex)
              continue;
            StopItem = true;
            break;
          }
          if (StopItem)
            continue;
        }
        var FoundItem = new RecoItemClass(ColumnCapture.Result, ColumnCapture.Result, ColumnCapture.Value, ColumnCapture.PageIndex,
          ColumnCapture.CommonLineIndex, ColumnCapture.Index, ColumnCapture.StartsAtSegment, ColumnCapture.EndsAtSegment,
           ColumnCapture.BoundingBox, ColumnCapture.Index, ColumnCapture.Deviation);
        var FoundItem2 = new RecoItemClass(OtherCapture.Result, OtherCapture.Result, OtherCapture.Value, OtherCapture.PageIndex,
          OtherCapture.CommonLineIndex, OtherCapture.Index, OtherCapture.StartsAtSegment, OtherCapture.EndsAtSegment,
           OtherCapture.BoundingBox, OtherCapture.Index, OtherCapture.Deviation);
        // The key and the value each become an item built from their own capture's text, page,
        // line, row index, segment range, box and deviation.
        var Item = new KeyValueItem();
        Item.key = FoundItem;
        Item.value = FoundItem2;
        FoundItems.Add(Item);
      }

      FT.Dispose();
      tDataSet.Dispose();
      var modItems = new List<IKeyValueItem>();
      foreach (var item in FoundItems)
      {
        var tkey = item.key;
        IKeyValueItem otherItem = null;
        foreach (var other in modItems)
        {
          if (!other.key.EqualInReco(tkey))
            continue;
          otherItem = other;
          break;
        }
        if (otherItem == null)
        {
          modItems.Add(item);
          continue;
        }
        var overtake = false;
        if (otherItem.Line != item.Line)
        {
          if (otherItem.value.Line == tkey.Line)
            continue;
          if (item.value.Line == tkey.Line)
            overtake = true;
          else if (Math.Abs(item.value.Line- tkey.Line) < Math.Abs(otherItem.value.Line - tkey.Line))
            overtake = true;
        }
        else
        {
          // On the same Line, the value whose Index is closer to the key's Index wins. Ties keep
          // the earlier pair.
          if (Math.Abs(item.value.Index - tkey.Index) < Math.Abs(otherItem.value.Index - tkey.Index))
            overtake = true;
        }
        if (!overtake)
          continue;
        // Remove and Add move the winning pair to the end, so the output order can differ from the
        // capture order.
        modItems.Remove(otherItem);
        modItems.Add(item);
      }
      // modItems is empty only when FoundItems is empty, so either branch yields the same empty
      // list in that case.
      if (modItems.Count > 0)
        FoundItems = modItems;
      return FoundItems;
    }

    /// <summary>
    /// Returns a fresh Configuration parsed from the SC_RX node. It returns null when the name is
    /// unknown, its first match is not a regular-expression search, or there is no CID.
    /// </summary>
    internal static BRAROZO.X4D.CAT.Search.Configuration RXConfig(string SearchName)
    {
      var allSearches = Searches.Values.ToList();
      SearchDescriptor searchDescriptor = null;
      foreach (var search_iter in allSearches)
      {
        if (search_iter.Name != SearchName)
          continue;
        if (search_iter.Type != SearchType.RegularExpression)
          break;
        searchDescriptor = search_iter;
        break;
      }
      if (searchDescriptor == null)
        return null;
      var CID = CoreApplication.Config.CID;
      if (CID == null)
        return null;
      var RegionTemplate = CID.RegionTemplates[SearchName];
      var Graph = RegionTemplate.CustomNode["SF2"];
      var ConfigNode = Graph.Root.GetDescendant("CONFIG/SC_RX");
      var node = (DNode)ConfigNode;
      var document = new XmlDocument();
      string wholeXML = node.Value.ToString();
      var theConfig = new BRAROZO.X4D.CAT.Search.Configuration();
      // Cuts off any text before the first "<Root>", such as an XML declaration. If the tag is
      // missing, IndexOf returns -1 and Substring throws ArgumentOutOfRangeException. A Root tag
      // with attributes does not match this text.
      int startPos = wholeXML.IndexOf("<Root>");
      wholeXML = wholeXML.Substring(startPos);

      theConfig.SetConfiguration(wholeXML);
      return theConfig;
    }

    /// <summary>
    /// The first simple search must be a RexpSearch, or the cast throws InvalidCastException. Its
    /// Pattern is overwritten on the caller's configuration object, and the change stays on that
    /// object. No dataset is passed, and the first capture of each stack is returned in result
    /// order.
    /// </summary>
    internal static List<BRAROZO.X4D.CAT.Search.Capture> ExecuteRXSearch(BRAROZO.X4D.CAT.FreeText.FreeText FT, BRAROZO.X4D.CAT.Search.Configuration SearchConfig, string RegularExpression)
    {
      var FoundCaptures = new List<BRAROZO.X4D.CAT.Search.Capture>();
      if (SearchConfig == null)
        return FoundCaptures;
      var rxSearch = (BRAROZO.X4D.CAT.Search.RexpSearch)SearchConfig.SimpleSearchList[0];
      rxSearch.Pattern = RegularExpression;
      BRAROZO.X4D.CAT.Search.SimpleSearchResult SSR = null;
      try
      {
        SSR = BRAROZO.X4D.CAT.Search.Engine.DoSimpleSearches(SearchConfig, FT, null);
      }
      catch (Exception e)
      {
        var g = e.Message;
        throw;
      }

      foreach (var CS_iter in SSR.CaptureStacks)
      {
        var thecapture = CS_iter.Captures[0];
        FoundCaptures.Add(thecapture);
      }

      return FoundCaptures;
    }

    /// <summary>
    /// Calls RXConfig each time, so the pattern is set on a fresh configuration and no caller-held
    /// object is changed. An unknown or non-regex search name gives an empty list.
    /// </summary>
    internal static List<BRAROZO.X4D.CAT.Search.Capture> ExecuteRXSearch(BRAROZO.X4D.CAT.FreeText.FreeText FT, string SearchName, string RegularExpression)
    {
      var FoundCaptures = new List<BRAROZO.X4D.CAT.Search.Capture>();
      var config = RXConfig(SearchName);

      if (config == null)
        return FoundCaptures;
      var rxSearch = (BRAROZO.X4D.CAT.Search.RexpSearch)config.SimpleSearchList[0];

      rxSearch.Pattern = RegularExpression;
      BRAROZO.X4D.CAT.Search.SimpleSearchResult SSR =null;
      try
      {
        SSR = BRAROZO.X4D.CAT.Search.Engine.DoSimpleSearches(config, FT, null);
      }
      catch (Exception e)
      {
        var g = e.Message;
        throw;
      }

      foreach (var CS_iter in SSR.CaptureStacks)
      {
        var thecapture = CS_iter.Captures[0];
        FoundCaptures.Add(thecapture);
      }

      return FoundCaptures;
    }

    #endregion //AE3000
    #region SF2-Core

    /// <summary>
    /// The first name match is used whatever its type. Column and KeyValue searches have their own
    /// handlers. BarcodeRectangle, RegularExpression and any other type fall through to
    /// FieldFinder.FindSF2Field, and an unknown name gives an empty list.
    /// </summary>
    public static List<IRecoItem> ExecuteSF2Search(string SearchName, SuperDoc SuperDoc)
    {
      // check input

      var allSearches = Searches.Values.ToList();
      SearchDescriptor searchDescriptor = null;
      foreach (var search_iter in allSearches)
      {
        if (search_iter.Name != SearchName)
          continue;
        searchDescriptor = search_iter;
        break;
      }
      var FoundWords = new List<IRecoItem>();
      if (searchDescriptor == null)
        return FoundWords;
      // evaluate based on search type
      switch (searchDescriptor.Type)
      {
        case SearchType.BarcodeRectangle:
            break;
        case SearchType.SetOfAssignedColumnValues:
          return ExecuteColumnSearch(SearchName, SuperDoc);
        case SearchType.KeyValue:
          return BuildGeneralizedList(ExecuteKeyValueSearch(SearchName, SuperDoc));
        case SearchType.RegularExpression:
            break;
      }

      var CIDItems = FieldFinder.FindSF2Field(SuperDoc, 0, SearchName);
      return CIDItems.ToList<IRecoItem>();
    }

    internal static SearchResult Result(SuperDoc SuperDoc, string RegionName)
    {
      // The COM pointer goes to the engine as a long, wide enough for a 64-bit process.
      // The reference that GetIUnknownForObject adds is never released here.
      var SuperDocPointer = (long)Marshal.GetIUnknownForObject(SuperDoc);
      var CurrentSearch = Engine.ExecuteSearch(SuperDocPointer, RegionName);

      return CurrentSearch;
    }

    /// <summary>
    /// The recognition result is passed the same way as the document, as a second IUnknown pointer
    /// cast to long, so the engine receives both the document and the input values.
    /// </summary>
    internal static SearchResult Result(SuperDoc SuperDoc, RID Result, string RegionName)
    {
      var SuperDocPointer = (long)Marshal.GetIUnknownForObject(SuperDoc);
      var RecoPointer = (long)Marshal.GetIUnknownForObject(Result);
      var CurrentSearch = Engine.ExecuteSearchWithInputValues(SuperDocPointer, RegionName, RecoPointer);

      return CurrentSearch;
    }

    #endregion //SF2-Core

    #region Helpers

    /// <summary>
    /// ASCIIEncoding turns each character outside 7-bit ASCII into the byte for '?', so non-ASCII
    /// text in the configuration is changed before DGraph parses it.
    /// </summary>
    private static byte[] StringToByteArray(string str)
    {
      System.Text.ASCIIEncoding encoding = new System.Text.ASCIIEncoding();
      return encoding.GetBytes(str);
    }

    /// <summary>
    /// Serialises the engine's stored configuration for the template, loads it into a DGraph and
    /// returns the value of RexpSearch/Pattern under its root. It returns null when the
    /// configuration or that node is missing.
    /// </summary>
    internal static string GetValueRegExpfromKeyValueSearch(IRegionTemplate Template)
    {
      var element = Engine.GetSearchConfiguration(Template.Name);

      if (element == null)
        return null;
      string s = element.ToString();
      DGraph mygraph = new DGraphClass();
      var Buffer = StringToByteArray(s);
      mygraph.LoadFromXMLBuffer(ref Buffer);
      var test = mygraph.Root;

      var node_ex = test.GetDescendant(@"RexpSearch/Pattern");
      if (node_ex == null)
        return null;
      return node_ex.Value.ToString();
    }

    /// <summary>
    /// Counts each distinct text between &lt;RecoName&gt; and &lt;/RecoName&gt; in the stored
    /// configuration and returns the most frequent one. Ties go to whichever tied name the
    /// dictionary enumerates first. It returns null when the template is not searched or no
    /// RecoName occurs.
    /// </summary>
    internal static string GetClassifierPrefix(IRegionTemplate Template)
    {
      if (!IsSearched(Template))
        return null;
      var SearchDescriptor = Searches[Template.Name];
      var element = Engine.GetSearchConfiguration(Template.Name);
      if (element == null)
        return null;

      string s = element.ToString();
      Dictionary<string, int> prefixOccurenceDict = new Dictionary<string, int>();

      int startPos = s.IndexOf("<RecoName>");
      while (startPos >= 0)
      {
        // 10 and 11 are the lengths of "<RecoName>" and "</RecoName>". Trim removes whitespace
        // before the name but not before the closing tag. Example: AB, AB, CD gives AB→2 and CD→1,
        // so "AB" is returned. A missing closing tag makes Substring(0, -1) throw.
        s = s.Substring(startPos + 10).Trim();
        startPos = s.IndexOf("</RecoName>");
        string name = s.Substring(0, startPos);
        if (!prefixOccurenceDict.ContainsKey(name))
          prefixOccurenceDict.Add(name, 0);
        prefixOccurenceDict[name]++;
        s = s.Substring(startPos + 11);
        startPos = s.IndexOf("<RecoName>");
      }

      if (prefixOccurenceDict.Count == 0)
        return null;

      int max = 0;
      foreach (var key in prefixOccurenceDict.Keys)
      {
        max = Math.Max(max, prefixOccurenceDict[key]);
      }

      if (max == 0)
        return null;
      foreach (var key_iter in prefixOccurenceDict.Keys)
        if (max == prefixOccurenceDict[key_iter])
          return key_iter;

      return null;
    }

    /// <summary>
    /// Falls back in three steps: a non-empty prefix from the SF2 configuration, then the XCONTEXT
    /// node's ClassifierPrefix attribute, then the global default when the template has no XCONTEXT
    /// node.
    /// </summary>
    internal static string GetClassifierPrefix(string RegionName)
    {
      var Template = Externals.CIDRegionTemplate(RegionName);
      var pfx = GetClassifierPrefix(Template);
      if (!string.IsNullOrEmpty(pfx))
        return pfx;

      var tGraph = Template.CustomNode["XCONTEXT"];
      if (tGraph == null)
        return ContextGlobals.gClassifierPrefix;
      return tGraph.Root.get_Attribute("ClassifierPrefix");
    }
    #endregion //Helpers
  }
}
