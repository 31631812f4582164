/*
 * Wraps a COM region-template link. Tag, the occurrence bounds and IsDocumentRegion are read and
 * written straight through. Template returns a new RegionTemplate wrapper on each read, or null
 * when COM has none.
 */
using System;

namespace Zendelor.AddIn.DCID
{
  [System.Runtime.InteropServices.ComVisible(false)]
  [CLSCompliant(true)]
  public class RegionTemplateLink
  {
    [CLSCompliant(false)]
    public RegionTemplateLink(Zendelor.DCID.Interop.IRegionTemplateLink value)
    {
      this.m_InternalCOMObject = value;
    }

    [CLSCompliant(false)]
    internal Zendelor.DCID.Interop.IRegionTemplateLink m_InternalCOMObject;

    public System.String Tag
    {
      get
      {
        return m_InternalCOMObject.Tag;
      }
      set { m_InternalCOMObject.Tag = value; }
    }
    /// <summary>
    /// The minimum and maximum are stored independently. Nothing here checks that MinOccurrences
    /// stays at or below MaxOccurrences, or that either is non-negative.
    /// </summary>
    public System.Int32 MinOccurrences
    {
      get
      {
        return m_InternalCOMObject.MinOccurrences;
      }
      set { m_InternalCOMObject.MinOccurrences = value; }
    }
    public System.Int32 MaxOccurrences
    {
      get
      {
        return m_InternalCOMObject.MaxOccurrences;
      }
      set { m_InternalCOMObject.MaxOccurrences = value; }
    }
    public Zendelor.AddIn.DCID.RegionTemplate Template
    {
      get
      {
        // A new wrapper is built per read, so two reads compare unequal by reference.
        if (m_InternalCOMObject.Template == null)
        {
          return null;
        }
        return new RegionTemplate(m_InternalCOMObject.Template);
      }
    }
    public System.Boolean IsDocumentRegion
    {
      get
      {
        return m_InternalCOMObject.IsDocumentRegion;
      }
      set { m_InternalCOMObject.IsDocumentRegion = value; }
    }
  }
  
}
