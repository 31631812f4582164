/*
 * Defines configurable search steps and how their settings are stored as XML in a Data node tree.
 * SearchStep holds the layout and selection settings shared by steps, resets them to defaults on
 * construction, and writes only values that differ from those defaults, so loading always resets
 * first and reads each child with the current value as fallback. RexpSearch adds a pattern,
 * regular-expression options and a best-selection mode, and nests all of its settings under its
 * own RexpSearch node. SearchStep.Reset is not virtual, so the base constructor never runs
 * RexpSearch.Reset, and the RexpSearch constructors call it themselves. GetConfiguration and
 * SetConfiguration pass a step to and from an XML string, and two helpers pack a list of
 * separators into one escaped string and back.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using sys = System;

using BRAROZO.X4D.CAT.Internal;
using RE = BRAROZO.X4D.CAT.RegularExpressions;
using db = BRAROZO.X4D.CAT.Database;


namespace BRAROZO.X4D.CAT.Search
{
/// <summary>
/// Base for search steps: layout, alignment, duplicate and character-class settings plus their XML
/// form; the step type is fixed by the constructor.
/// </summary>
public class SearchStep
{
/// <summary>
/// Set once by the constructor and exposed read-only through Type.
/// </summary>
internal SearchType _eType;

public SearchStep( SearchType eType )
{
   _eType = eType;
   // Puts every setting into its default state, so a fresh step is ready to use without loading
   // anything.
   Reset();
}

/// <summary>
/// Default values; WriteToXML leaves out most of them and LoadFromXML relies on them as fallbacks
/// for missing children.
/// </summary>
internal void Reset()
{
   VerticalLines = 1;
   Disabled = false;
   HorizontalGap = 50;
   SearchDirection = SearchDirection.Nothing;
   LeftAligned = false;
   RightAligned = false;
   AllPreviousAsLast = false;
   AllowDuplicates = false;
   AdditionalCharClasses = null;
}

#region Read/Write options as XML

/// <summary>
/// Appends one child per non-default setting to the current node of oData and returns the whole
/// document as a string, so several objects can write into the same tree.
/// </summary>
protected string WriteToXML( Data oData )
{
   // An unpositioned Data gets the root as its target node.
   if (!oData.IsNode())  oData.SetToRoot();

   if (VerticalLines != 1)  oData.CreateChildStr( "VerticalLines", VerticalLines.ToString() );
   if (HorizontalGap > 0)  oData.CreateChildStr( "HorizontalGap", HorizontalGap.ToString() );
   if (Disabled)  oData.CreateChildStr( "Disabled", true.ToString() );
   if (AdditionalCharClasses != null)  SearchBase.CharClassesToXML( AdditionalCharClasses, oData );
   // RecoName reads an empty string when no id is set, so the node is written only for a real id.
   if (RecoName != "")  oData.CreateChildStr( "RecoName", _sRecoId );
   if (!string.IsNullOrEmpty(Tag))  oData.CreateChildStr( "Tag", Tag );
   if (SearchDirection != SearchDirection.Nothing)  oData.CreateChildStr( "SearchDirection", SearchDirection.ToString() );
   if (LeftAligned)  oData.CreateChildStr( "LeftAligned", true.ToString() );
   if (RightAligned)  oData.CreateChildStr( "RightAligned", true.ToString() );
   if (AllPreviousAsLast)  oData.CreateChildStr( "AllPreviousAsLast", true.ToString() );
   if (AllowDuplicates)  oData.CreateChildStr( "AllowDuplicates", true.ToString() );

   return oData.ToString();
}

/// <summary>
/// Serializes into a fresh Data that is disposed once its string has been taken.
/// </summary>
protected string WriteToXML()
{
   using (Data oData = new Data())
   {
      return WriteToXML( oData );
   }
}
#endregion

#region Load options from xml

/// <summary>
/// Reset first, then each value is read with its current default as fallback, so missing children
/// leave the defaults in place; a null or non-node input yields a fully reset step.
/// </summary>
protected void LoadFromXML( Data oData )
{
   Reset();
   if (oData == null || !oData.IsNode())  return;

   VerticalLines = Data.ReadChildInt( oData, "VerticalLines", VerticalLines );
   HorizontalGap = Data.ReadChildInt( oData, "HorizontalGap", HorizontalGap );
   // The RecoName setter stores an empty value as null.
   RecoName = oData.GetChildValStr( "RecoName" );
   AdditionalCharClasses = SearchBase.CharClassesFromXML( oData );
   Disabled = Data.ReadChildBool( oData, "Disabled", Disabled );
   Tag = oData.GetChildValStr( "Tag" );
   // An empty Tag becomes null, matching the IsNullOrEmpty check used when writing.
   if (string.IsNullOrEmpty(Tag))  Tag = null;

   // With no child, the fallback is the reset value Nothing; parsing ignores case, and an unknown
   // name makes Enum.Parse throw.
   string s = oData.GetChildValStr( "SearchDirection", SearchDirection.ToString() );
   SearchDirection = sys.Enum.Parse( typeof(SearchDirection), s, true ) as SearchDirection? ?? default(SearchDirection);

   LeftAligned = Data.ReadChildBool( oData, "LeftAligned", LeftAligned );
   RightAligned = Data.ReadChildBool( oData, "RightAligned", RightAligned );
   AllPreviousAsLast = Data.ReadChildBool( oData, "AllPreviousAsLast", AllPreviousAsLast );
   AllowDuplicates = Data.ReadChildBool( oData, "AllowDuplicates", AllowDuplicates );
}

protected void LoadFromXML( string sXML )
{
   using (Data oData = new Data(sXML))  LoadFromXML( oData );
}
#endregion


/// <summary>
/// Splits an escaped separator string into entries: each plain code becomes a one-character entry,
/// and codes between two escape codes form one multi-character entry. With escape E, the input
/// aExyEb gives a, xy, b, and EE gives a single entry holding E itself.
/// </summary>
internal List<string> SepStrToList( string sSepStr )
{
   List<string> olist = new List<string>();
   if (sSepStr == null)  return olist;

   int i;
   string s;

   int[] acodes = Aux.StringToIntArr( sSepStr );
   for (int iChr=0; iChr < acodes.Length; iChr++)
   {
      i = acodes[iChr];
      // Skips the opening escape code and gathers codes up to the closing one, which the outer
      // loop's increment then steps past.
      if (i == _iSepListEsc)
      {
         iChr++; // Beginn-Escape ignorieren
         s = "";
         for (; ; ) 
         {
            i = acodes[iChr];
            if (i == _iSepListEsc)  break;
            s += Aux.IntToString( i );
            iChr++;
         }
         // Two escape codes in a row stand for the escape character itself, which SepListToStr
         // writes as a doubled escape.
         if (s == "")  s = Aux.IntToString( _iSepListEsc );
      }
      else  s = Aux.IntToString( i );
      olist.Add( s );
   }
   return olist;
}

/// <summary>
/// Inverse of SepStrToList: single characters are appended as they are (the escape code itself as
/// two escape codes), longer strings are wrapped in the escape code, and empty entries are skipped.
/// </summary>
internal string SepListToStr( List<string> oSepList )
{
   string sr = "";
   string sEsc = Aux.IntToString( _iSepListEsc );

   if (oSepList == null)  return sr;
   foreach (string ss in oSepList)
   {
      int l = Aux.StringLength( ss );
      if (l == 0)  continue;
      if (l == 1)
      {
         sr += ss == sEsc ? sEsc+sEsc : ss;
      }
      else sr += sEsc+ss+sEsc;
   }
   return sr;
}

/// <summary>
/// Character code that marks the escaped entries in the separator string read and written by
/// SepStrToList and SepListToStr.
/// </summary>
private int _iSepListEsc = 63;

public SearchType Type  {  get {  return _eType;  }  }
public int VerticalLines  {  get;  set;  }
public int HorizontalGap  {  get;  set;  }
public SearchDirection SearchDirection  {  get;  set;  }
public bool LeftAligned  {  get;  set;  }
public bool RightAligned  {  get;  set;  }
public bool AllPreviousAsLast  {  get;  set;  }
public bool AllowDuplicates  {  get;  set;  }
public bool Disabled  {  get;  set;  }
public string[] AdditionalCharClasses  {  get;  set;  }
internal string _sRecoId;
/// <summary>
/// Stores an empty name as null and reports null as an empty string, so callers never see null
/// here.
/// </summary>
public string RecoName  {  get {  return _sRecoId==null?"":_sRecoId;  }  set {  _sRecoId = value==""? null: value;  }  }
public string Tag  {  get;  set;  }
internal ESelection _eSelection;

}//class SearchStep


/// <summary>
/// Search step that finds text with a regular expression; Reset sets its own option defaults on top
/// of the base ones.
/// </summary>
public class RexpSearch: SearchStep
{

/// <summary>
/// Hides SearchStep.Reset instead of overriding it, so it takes effect only when called through a
/// RexpSearch reference.
/// </summary>
internal void Reset()
{
   base.Reset();
   Pattern = null;
   // A new Options object each time, so settings from an earlier load don't carry over.
   Options = new RE.Options();
   Options.MultiLine = true;
   Options.ExplicitCapture = true;
   Options.MaxGapSize = 200;
   Options.IgnoreCase = true;
   Options.IgnoreInputWhitespace = true;
   Options.WithinLine = true;
   Options.ExpandUmlauts = true;
   Options.Boundaries.WholeSegments = true;
}

#region Read/Write options as XML

/// <summary>
/// Writes only the options that differ from the defaults set in Reset, for example MaxGapSize only
/// when it is not 200 and IgnoreCase only when it is false.
/// </summary>
internal static void WriteOptionsToXML( RE.Options oOptions, Data oData )
{
   if (oOptions == null) return;

   if (oOptions.MaxGapSize != 200)  oData.CreateChildStr( "MaxGapSize", oOptions.MaxGapSize.ToString() );
   if (oOptions.IgnoreCase == false)  oData.CreateChildStr( "IgnoreCase", false.ToString() );
   if (oOptions.MultiLine == false)  oData.CreateChildStr( "MultiLine", false.ToString() );
   if (oOptions.IgnoreInputWhitespace == false)  oData.CreateChildStr( "IgnoreInputWhitespace", false.ToString() );
   if (oOptions.ExplicitCapture == false)  oData.CreateChildStr( "ExplicitCapture", false.ToString() );
   if (oOptions.ExpandUmlauts == false)  oData.CreateChildStr( "ExpandUmlauts", false.ToString() );
   if (oOptions.CutRegion)  oData.CreateChildStr( "CutRegion", true.ToString() );
   // WithinPage is stored only together with WithinLine=false, so it is not kept while WithinLine
   // is true.
   if (oOptions.WithinLine == false)
   {
      oData.CreateChildStr( "WithinLine", false.ToString() );
      if (oOptions.WithinPage == false)  oData.CreateChildStr( "WithinPage", false.ToString() );
   }
   if (oOptions.SingleLine)  oData.CreateChildStr( "SingleLine", true.ToString() );
   if (oOptions.IgnorePatternWhitespace)  oData.CreateChildStr( "IgnorePatternWhitespace", true.ToString() );
   if (!CharSet.IsEmpty(oOptions.IgnoreInputCharacters))  oData.CreateChildStr( "IgnoreInputCharacters", oOptions.IgnoreInputCharacters );
   if (!CharSet.IsEmpty(oOptions.AdditionalWordCharacters))  oData.CreateChildStr( "AdditionalWordCharacters", oOptions.AdditionalWordCharacters );
   if (!CharSet.IsEmpty(oOptions.AdditionalNonWordCharacters))  oData.CreateChildStr( "AdditionalNonWordCharacters", oOptions.AdditionalNonWordCharacters );
   SearchBase.WriteCharSetToXML( oOptions.TrimLeft, "TrimLeft", oData );
   SearchBase.WriteCharSetToXML( oOptions.TrimRight, "TrimRight", oData );
   if (oOptions.PreferDistOverLength)  oData.CreateChildStr( "PreferDistOverLength", true.ToString() );

   // Nested option objects write their own children and are skipped when null.
   if (oOptions.Boundaries != null)  oOptions.Boundaries.WriteToXML( oData );
   if (oOptions.MaxDeviation != null)  oOptions.MaxDeviation.WriteToXML( oData );
   if (oOptions.Replacements != null)  oOptions.Replacements.WriteToXML( oData );
   if (oOptions.Region != null)  oOptions.Region.WriteToXML( oData );

   if (oOptions.MultiCharReplacements != null)
   {
      foreach (string s in oOptions.MultiCharReplacements)  oData.CreateChildStr( "MultiCharReplacements", s );
   }
}

/// <summary>
/// Opens a new RexpSearch node, writes the base settings, the pattern and the options into it, and
/// returns the document text.
/// </summary>
internal string WriteToXML( Data oData )
{
   if (!oData.IsNode())  oData.SetToRoot();

   oData.SetToNewSucc( "RexpSearch" );

   base.WriteToXML( oData );
   // Pattern is written even when it is null.
   oData.CreateChildStr( "Pattern", Pattern );
   WriteOptionsToXML( Options, oData );
   if (BestSelection != SelectionMode.Undefined)  oData.CreateChildStr( "BestSelection", BestSelection.ToString() );

   // Moves back to the parent node so the caller can go on writing siblings.
   oData.SetToPred();

   return oData.ToString();
}

internal string WriteToXML()
{
   using (Data oData = new Data())
   {
      return WriteToXML( oData );
   }
}
#endregion

#region Load options from xml
/// <summary>
/// Fills an existing options object, using its current values as fallbacks; Boundaries,
/// MaxDeviation, Replacements and Region are called without null checks, so they must already
/// exist.
/// </summary>
internal static void LoadOptionsFromXML( RE.Options oOptions, Data oData )
{
   oOptions.MaxGapSize = Data.ReadChildInt( oData, "MaxGapSize", oOptions.MaxGapSize );
   oOptions.IgnoreCase = Data.ReadChildBool( oData, "IgnoreCase", oOptions.IgnoreCase );
   oOptions.MultiLine = Data.ReadChildBool( oData, "MultiLine", oOptions.MultiLine );
   oOptions.IgnoreInputWhitespace = Data.ReadChildBool( oData, "IgnoreInputWhitespace", oOptions.IgnoreInputWhitespace );
   oOptions.ExplicitCapture = Data.ReadChildBool( oData, "ExplicitCapture", oOptions.ExplicitCapture );
   oOptions.ExpandUmlauts = Data.ReadChildBool( oData, "ExpandUmlauts", oOptions.ExpandUmlauts );
   oOptions.CutRegion = Data.ReadChildBool( oData, "CutRegion", oOptions.CutRegion );
   oOptions.WithinLine = Data.ReadChildBool( oData, "WithinLine", oOptions.WithinLine );
   oOptions.WithinPage = Data.ReadChildBool( oData, "WithinPage", oOptions.WithinPage );
   oOptions.SingleLine = Data.ReadChildBool( oData, "SingleLine", oOptions.SingleLine );
   oOptions.IgnorePatternWhitespace = Data.ReadChildBool( oData, "IgnorePatternWhitespace", oOptions.IgnorePatternWhitespace );
   oOptions.PreferDistOverLength = Data.ReadChildBool( oData, "PreferDistOverLength", oOptions.PreferDistOverLength );
   oOptions.IgnoreInputCharacters = oData.GetChildValStr( "IgnoreInputCharacters", oOptions.IgnoreInputCharacters );
   oOptions.AdditionalWordCharacters = oData.GetChildValStr( "AdditionalWordCharacters", oOptions.AdditionalWordCharacters );
   oOptions.AdditionalNonWordCharacters = oData.GetChildValStr( "AdditionalNonWordCharacters", oOptions.AdditionalNonWordCharacters );
   oOptions.TrimLeft = SearchBase.LoadCharSetFromXML( "TrimLeft", oData );
   oOptions.TrimRight = SearchBase.LoadCharSetFromXML( "TrimRight", oData );

   oOptions.Boundaries.LoadFromXML( oData );
   oOptions.MaxDeviation.LoadFromXML( oData );
   oOptions.Replacements.LoadFromXML( oData );
   oOptions.Region.LoadFromXML( oData );

   // Each MultiCharReplacements child is one entry; empty values are dropped, and the array is
   // replaced only if at least one entry remains.
   int[] ai = oData.GetNamedSuccArr( "MultiCharReplacements" );
   if (ai != null && ai.Length > 0)
   {
      List<string> olist = new List<string>();
      for (int i=0; i < ai.Length; i++)
      {
         oData.SetToNode( ai[i] );
         string s = oData.GetValStr();
         if (!string.IsNullOrEmpty(s))  olist.Add( s );
         oData.SetToPred();
      }
      if (olist.Count > 0)  oOptions.MultiCharReplacements = olist.ToArray();
   }
}

/// <summary>
/// Reads a RexpSearch child node; if there is none, the step stays at its reset defaults.
/// </summary>
internal void LoadFromXML( Data oData )
{
   Reset();
   if (oData == null || !oData.IsNode()) return;
   if (!oData.SetToSucc("RexpSearch"))  return;

   // base.LoadFromXML runs SearchStep.Reset again, which touches only base fields, so the Pattern
   // and Options defaults just set stay in place.
   base.LoadFromXML( oData );
   Pattern = oData.GetChildValStr( "Pattern", null );
   LoadOptionsFromXML( Options, oData );
   string s = oData.GetChildValStr( "BestSelection", BestSelection.ToString() );
   // Missing value parses to the current value, Undefined after Reset; unknown names throw.
   BestSelection = sys.Enum.Parse( typeof(SelectionMode), s, true ) as SelectionMode? ?? default(SelectionMode);

   // Leaves the Data position on the node it was on before the call.
   oData.SetToPred();
}

internal void LoadFromXML( string sXML )
{
   using (Data oData = new Data(sXML))  LoadFromXML( oData );
}
#endregion

public RexpSearch(): base( SearchType.Rexp )
{
   // Needed because the base constructor only runs SearchStep.Reset, leaving Pattern and Options
   // unset.
   Reset();
}

public RexpSearch( string sPattern ): base( SearchType.Rexp )
{
   Reset();
   Pattern = sPattern;
}

public string Pattern  {  get;  set;  }
public RE.Options Options  {  get;  set;  }
public SelectionMode BestSelection  {  get;  set;  }
/// <summary>
/// How the best of several matches is chosen; Undefined is the default and is not written to XML.
/// </summary>
public enum SelectionMode
{
   Undefined,
   GeometricalFirst,
   GeometricalLast,
}

/// <summary>
/// Returns the step's settings as an XML string in the same format that SetConfiguration reads.
/// </summary>
public string GetConfiguration()
{
   return WriteToXML();
}

/// <summary>
/// Replaces all settings with those in the XML; anything not in it returns to its default.
/// </summary>
public void SetConfiguration( string sXML )
{
   LoadFromXML( sXML );
}

}//class RexpSearch

}//ns
