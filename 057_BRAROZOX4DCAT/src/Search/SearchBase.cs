/*
 * Helpers shared by the search classes for storing options as XML in Data nodes and for setting
 * default database-search options. SetStdOptions sets exactly the values that WriteOptionsToXML
 * leaves out (gap 200, minimal key length 3, case and whitespace ignored, umlauts expanded, within
 * line), so a written node holds only deviations. LoadOptionsFromXML reads each value with the
 * object's current value as fallback, so it rebuilds the full settings only on an object that
 * already holds those defaults. Character classes and character sets have matching write and read
 * helpers, and the filter regex and filter columns become nested nodes that are entered with
 * SetToSucc or SetToNode and left with SetToPred.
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
/// Static helpers with no state; every method works on the Data position passed in.
/// </summary>
internal class SearchBase
{

/// <summary>
/// Defaults for database searches; the values here match the ones WriteOptionsToXML leaves out.
/// </summary>
internal static void SetStdOptions( db.Options oOptions )
{
   oOptions.MaxGapSize = 200;
   oOptions.IgnoreCase = true;
   oOptions.IgnoreInputWhitespace = true;
   oOptions.WithinLine = true;
   oOptions.ExpandUmlauts = true;
   oOptions.MinimalKeyLength = 3;
   oOptions.Boundaries.WholeSegments = true;
   // Clears the target config and multi-character replacements, which are then not written.
   oOptions.TargetConfig = null;
   oOptions.MultiCharReplacements = null;
}

#region Read/Write options as XML

/// <summary>
/// Returns the values of all AdditionalCharClass children in node order, or null when there are
/// none, never an empty array.
/// </summary>
internal static string[] CharClassesFromXML( Data oData )
{
   int[] ai = oData.GetNamedSuccArr( "AdditionalCharClass" );
   if (ai == null || ai.Length == 0) return null;
   string[] s = new string[ai.Length];
   for (int i=0; i < ai.Length; i++)
   {
      // Enters each found child to read its value and then steps back, so the caller's position is
      // the same afterwards.
      oData.SetToNode( ai[i] );
      s[i] = oData.GetValStr();
      oData.SetToPred();
   }
   return s;
}

/// <summary>
/// Writes one AdditionalCharClass child per entry; null entries and entries shorter than two
/// characters are skipped and are lost on reload.
/// </summary>
internal static void CharClassesToXML( string[] oCharClasses, Data oData )
{
   if (!oData.IsNode())  oData.SetToRoot();
   if (oCharClasses != null)
   {
      foreach (string s in oCharClasses)
         if (s != null && s.Length >= 2)  oData.CreateChildStr( "AdditionalCharClass", s );
   }
}

internal static void WriteCharSetToXML( CharSet o, string sNode, Data oData )
{
   // Liegt die Menge als String vor, soll sie auch als Zeichenkette gespeichert werden
   if (o == null)  return;
   else if (o.IsSimple)
   {
      // A simple set goes under the name plus "String", for example TrimLeftString; an empty
      // simple string writes nothing.
      if (!string.IsNullOrEmpty(o.SimpleString))  oData.CreateChildStr( sNode+"String", o.SimpleString );
   }
   else if (!CharSet.IsEmpty(o))  oData.CreateChildStr( sNode, o );
}

/// <summary>
/// Writes only values that differ from SetStdOptions, then the nested objects, the filter regex,
/// the filter columns and the replacements.
/// </summary>
internal static void WriteOptionsToXML( db.Options oOptions, Data oData )
{
   if (oOptions == null) return;

   if (oOptions.MaxGapSize != 200)  oData.CreateChildStr( "MaxGapSize", oOptions.MaxGapSize.ToString() );
   if (oOptions.PreferDistOverLength)  oData.CreateChildStr( "PreferDistOverLength", true.ToString() );
   if (oOptions.IgnoreCase==false)  oData.CreateChildStr( "IgnoreCase", false.ToString() );
   if (oOptions.IgnoreInputWhitespace==false) oData.CreateChildStr( "IgnoreInputWhitespace", false.ToString() );
   if (oOptions.ExpandUmlauts==false)  oData.CreateChildStr( "ExpandUmlauts", false.ToString() );
   if (oOptions.MinimalKeyLength != 3)  oData.CreateChildStr( "MinimalKeyLength", oOptions.MinimalKeyLength.ToString() );
   if (oOptions.WithinLine==false)
   {
      oData.CreateChildStr( "WithinLine", false.ToString() );
      if (oOptions.WithinPage==false)  oData.CreateChildStr( "WithinPage", false.ToString() );
   }
   if (oOptions.EnableBlockMatch)  oData.CreateChildStr( "EnableBlockMatch", true.ToString() );
   if (oOptions.IgnoreDictionaryWhitespace) oData.CreateChildStr( "IgnoreDictionaryWhitespace", true.ToString() );
   if (!CharSet.IsEmpty(oOptions.IgnoreInputCharacters))  oData.CreateChildStr( "IgnoreInputCharacters", oOptions.IgnoreInputCharacters );
   if (!CharSet.IsEmpty(oOptions.IgnoreDictionaryCharacters))  oData.CreateChildStr( "IgnoreDictionaryCharacters", oOptions.IgnoreDictionaryCharacters );
   if (!CharSet.IsEmpty(oOptions.AdditionalWordCharacters))  oData.CreateChildStr( "AdditionalWordCharacters", oOptions.AdditionalWordCharacters );
   if (!CharSet.IsEmpty(oOptions.AdditionalNonWordCharacters))  oData.CreateChildStr( "AdditionalNonWordCharacters", oOptions.AdditionalNonWordCharacters );
   WriteCharSetToXML( oOptions.TrimLeft, "TrimLeft", oData );
   WriteCharSetToXML( oOptions.TrimRight, "TrimRight", oData );
   // Written only when its integer value is nonzero.
   if ((int)oOptions.IgnoreLeadingCharacter != 0)  oData.CreateChildStr( "IgnoreLeadingCharacter", oOptions.IgnoreLeadingCharacter );
   if (!CharSet.IsEmpty(oOptions.DictionaryStopCharacters))  oData.CreateChildStr( "DictionaryStopCharacters", oOptions.DictionaryStopCharacters );
   if (oOptions.MinimalStopLength > 0)  oData.CreateChildStr( "MinimalStopLength", oOptions.MinimalStopLength.ToString() );
   if (oOptions.MinimalMatchLength > 0)  oData.CreateChildStr( "MinimalMatchLength", oOptions.MinimalMatchLength.ToString() );
   if (!string.IsNullOrEmpty(oOptions.TargetConfig))  oData.CreateChildStr( "TargetConfig", oOptions.TargetConfig );

   // Boundaries is written without a null check, unlike the three objects that follow.
   oOptions.Boundaries.WriteToXML( oData );

   if (oOptions.MaxDeviation != null)  oOptions.MaxDeviation.WriteToXML( oData );
   if (oOptions.Replacements != null)  oOptions.Replacements.WriteToXML( oData );
   if (oOptions.Region != null)  oOptions.Region.WriteToXML( oData );

   // The filter regex gets its own FilterRegex node holding the pattern and one child per flag
   // that is set in FilterOptions.
   if (!string.IsNullOrEmpty(oOptions.FilterRegex))
   {
      oData.SetToNewSucc( "FilterRegex" );
      oData.CreateChildStr( "Pattern", oOptions.FilterRegex );
      // Turns the FilterOptions flags into an options object so each flag can be read as a
      // property.
      RE.Options o = new RE.Options( oOptions.FilterOptions );
      if (o.IgnoreCase)  oData.CreateChildStr( "IgnoreCase", true.ToString() );
      if (o.MultiLine)  oData.CreateChildStr( "MultiLine", true.ToString() );
      if (o.IgnoreInputWhitespace)  oData.CreateChildStr( "IgnoreInputWhitespace", true.ToString() );
      if (o.ExpandUmlauts)  oData.CreateChildStr( "ExpandUmlauts", true.ToString() );
      if (o.SingleLine)  oData.CreateChildStr( "SingleLine", true.ToString() );
      if (o.IgnorePatternWhitespace)  oData.CreateChildStr( "IgnorePatternWhitespace", true.ToString() );
      oData.SetToPred();
   }
   // One FilterColumn node per non-null entry, with its boolean flags written only when true.
   if (oOptions.FilterColumns != null)
   {
      foreach (db.FilterColumn ofc in oOptions.FilterColumns)
      if (ofc != null)
      {
         oData.SetToNewSucc( "FilterColumn" );
         oData.CreateChildStr( "Column", ofc.Column );
         oData.CreateChildStr( "Entry", ofc.Entry );
         if (ofc.IgnoreCase)  oData.CreateChildStr( "IgnoreCase", true.ToString() );
         if (ofc.IsRegexp)  oData.CreateChildStr( "IsRegexp", true.ToString() );
         if (ofc.Excluding)  oData.CreateChildStr( "Excluding", true.ToString() );
         oData.SetToPred();
      }
   }
   if (oOptions.MultiCharReplacements != null)
   {
      foreach (string s in oOptions.MultiCharReplacements)
         oData.CreateChildStr( "MultiCharReplacements", s );
   }
}
#endregion

#region Load options from xml
/// <summary>
/// The simple string form under the name plus "String" is checked first; otherwise the plain node
/// is used, and an empty or missing value yields null.
/// </summary>
internal static CharSet LoadCharSetFromXML( string sNode, Data oData )
{
   string s = oData.GetChildValStr( sNode+"String" );
   if (s != null)  return new CharSet(s,false);
   else
   {
      s = oData.GetChildValStr( sNode );
      if (!string.IsNullOrEmpty(s))  return new CharSet(s);
      else  return null;
   }
}

/// <summary>
/// Fills an existing options object; missing children keep its current values, so call it on an
/// object set up with SetStdOptions.
/// </summary>
internal static void LoadOptionsFromXML( db.Options oOptions, Data oData )
{
   oOptions.MaxGapSize = Data.ReadChildInt( oData, "MaxGapSize", oOptions.MaxGapSize );
   oOptions.PreferDistOverLength = Data.ReadChildBool( oData, "PreferDistOverLength", oOptions.PreferDistOverLength );
   oOptions.IgnoreCase = Data.ReadChildBool( oData, "IgnoreCase", oOptions.IgnoreCase );
   oOptions.IgnoreInputWhitespace = Data.ReadChildBool( oData, "IgnoreInputWhitespace", oOptions.IgnoreInputWhitespace );
   oOptions.ExpandUmlauts = Data.ReadChildBool( oData, "ExpandUmlauts", oOptions.ExpandUmlauts );
   oOptions.MinimalKeyLength = Data.ReadChildInt( oData, "MinimalKeyLength", oOptions.MinimalKeyLength );
   oOptions.WithinLine = Data.ReadChildBool( oData, "WithinLine", oOptions.WithinLine );
   oOptions.WithinPage = Data.ReadChildBool( oData, "WithinPage", oOptions.WithinPage );
   oOptions.EnableBlockMatch = Data.ReadChildBool( oData, "EnableBlockMatch", oOptions.EnableBlockMatch );
   oOptions.IgnoreDictionaryWhitespace = Data.ReadChildBool( oData, "IgnoreDictionaryWhitespace", oOptions.IgnoreDictionaryWhitespace );
   oOptions.IgnoreInputCharacters = oData.GetChildValStr( "IgnoreInputCharacters", oOptions.IgnoreInputCharacters );
   oOptions.IgnoreDictionaryCharacters = oData.GetChildValStr( "IgnoreDictionaryCharacters", oOptions.IgnoreDictionaryCharacters );
   oOptions.AdditionalWordCharacters = oData.GetChildValStr( "AdditionalWordCharacters", oOptions.AdditionalWordCharacters );
   oOptions.AdditionalNonWordCharacters = oData.GetChildValStr( "AdditionalNonWordCharacters", oOptions.AdditionalNonWordCharacters );
   oOptions.TrimLeft = LoadCharSetFromXML( "TrimLeft", oData );
   oOptions.TrimRight = LoadCharSetFromXML( "TrimRight", oData );
   oOptions.IgnoreLeadingCharacter = oData.GetChildValStr( "IgnoreLeadingCharacter", oOptions.IgnoreLeadingCharacter );
   oOptions.DictionaryStopCharacters = oData.GetChildValStr( "DictionaryStopCharacters", oOptions.DictionaryStopCharacters );
   oOptions.MinimalStopLength = Data.ReadChildInt( oData, "MinimalStopLength", oOptions.MinimalStopLength );
   oOptions.MinimalMatchLength = Data.ReadChildInt( oData, "MinimalMatchLength", oOptions.MinimalMatchLength );
   oOptions.TargetConfig = oData.GetChildValStr( "TargetConfig", oOptions.TargetConfig );

   // These nested objects load themselves and must not be null.
   oOptions.Boundaries.LoadFromXML( oData );
   oOptions.MaxDeviation.LoadFromXML( oData );
   oOptions.Replacements.LoadFromXML( oData );
   oOptions.Region.LoadFromXML( oData );

   // If there is no FilterRegex node, the earlier FilterRegex and FilterOptions stay unchanged.
   if (oData.SetToSucc("FilterRegex"))
   {
      oOptions.FilterRegex = oData.GetChildValStr( "Pattern", "" );
      // Cleared before the stored flags are ORed back in, so only flags saved as true end up set.
      oOptions.FilterOptions = 0;
      if (Data.ReadChildBool( oData, "IgnoreCase", false ))  oOptions.FilterOptions |= RE.RegexOptions.IgnoreCase;
      if (Data.ReadChildBool( oData, "MultiLine", false ))  oOptions.FilterOptions |= RE.RegexOptions.MultiLine;
      if (Data.ReadChildBool( oData, "IgnoreInputWhitespace", false ))  oOptions.FilterOptions |= RE.RegexOptions.IgnoreInputWhitespace;
      if (Data.ReadChildBool( oData, "ExpandUmlauts", false ))  oOptions.FilterOptions |= RE.RegexOptions.ExpandUmlauts;
      if (Data.ReadChildBool( oData, "SingleLine", false ))  oOptions.FilterOptions |= RE.RegexOptions.SingleLine;
      if (Data.ReadChildBool( oData, "IgnorePatternWhitespace", false ))  oOptions.FilterOptions |= RE.RegexOptions.IgnorePatternWhitespace;
      oData.SetToPred();
   }

   // Each FilterColumn node becomes a new entry; with none, the earlier list is kept.
   int[] ai = oData.GetNamedSuccArr( "FilterColumn" );
   if (ai != null && ai.Length > 0)
   {
      // A non-empty load replaces the whole list instead of adding to it.
      oOptions.FilterColumns = new List<db.FilterColumn>();
      for (int i=0; i < ai.Length; i++)
      {
         oData.SetToNode( ai[i] );
         db.FilterColumn ofc = new db.FilterColumn();
         ofc.Column = oData.GetChildValStr( "Column", "" );
         ofc.Entry = oData.GetChildValStr( "Entry", "" );
         if (Data.ReadChildBool( oData, "IgnoreCase", false ))  ofc.IgnoreCase = true;
         if (Data.ReadChildBool( oData, "IsRegexp", false ))  ofc.IsRegexp = true;
         if (Data.ReadChildBool( oData, "Excluding", false ))  ofc.Excluding = true;
         oOptions.FilterColumns.Add( ofc );
         oData.SetToPred();
      }
   }

   // Unlike the RexpSearch reader, empty replacement values are kept here.
   ai = oData.GetNamedSuccArr( "MultiCharReplacements" );
   if (ai != null && ai.Length > 0)
   {
      List<string> olist = new List<string>();
      for (int i=0; i < ai.Length; i++)
      {
         oData.SetToNode( ai[i] );
         string s = oData.GetValStr();
         olist.Add( s );
         oData.SetToPred();
      }
      if (olist.Count > 0)  oOptions.MultiCharReplacements = olist.ToArray();
   }
}
#endregion

}//class SearchBase
}//ns
