/*
 * Exposes a COM collection of region-template links as a .NET enumerable keyed by name. Lookup,
 * Count, ItemExists, Add, Remove and Clear all go straight to the held COM reference. Every COM
 * link handed back is wrapped in a new RegionTemplateLink, and null results stay null.
 */
using System;
using System.Collections.Generic;

namespace Zendelor.AddIn.DCID
{
  [System.Runtime.InteropServices.ComVisible(false)]
  [CLSCompliant(true)]
  public class RegionTemplateLinks : System.Collections.IEnumerable
  {
    [CLSCompliant(false)]
    public RegionTemplateLinks(Zendelor.DCID.Interop.IRegionTemplateLinks value)
    {
      this.m_InternalCOMObject = value;
      // One ItemExists helper per collection. It queries this owner's COM reference on each
      // lookup.
      m_ItemExistsIndexer = new ItemExistsIndexer(this);
    }

    [CLSCompliant(false)]
    internal Zendelor.DCID.Interop.IRegionTemplateLinks m_InternalCOMObject;

    /// <summary>
    /// The COM indexer is called twice for one lookup. Each call of this getter yields a distinct
    /// RegionTemplateLink object.
    /// </summary>
    public RegionTemplateLink this[System.String Name]
    {
      get
      {
        if (this.m_InternalCOMObject[Name] == null)
        {
          return null;
        }
        return new RegionTemplateLink(this.m_InternalCOMObject[Name]);
      }
    }

    public System.Int32 Count
    {
      get
      {
        return m_InternalCOMObject.Count;
      }
    }

    internal ItemExistsIndexer m_ItemExistsIndexer;

    public class ItemExistsIndexer
    {
      private RegionTemplateLinks m_Owner;
      public ItemExistsIndexer(RegionTemplateLinks Owner)
      {
        this.m_Owner = Owner;
      }
      public System.Boolean this[System.String Name]
      {
        get
        {
          return m_Owner.m_InternalCOMObject.get_ItemExists(Name);
        }
      }
    }

    public ItemExistsIndexer ItemExists
    {
      get
      {
        return m_ItemExistsIndexer;
      }
    }

    public System.Collections.IEnumerator GetEnumerator()
    {
      // Enumeration wraps the COM enumerator in RegionTemplateLinksEnumerator, so each foreach
      // starts a fresh COM enumeration.
      return new RegionTemplateLinksEnumerator(m_InternalCOMObject.GetEnumerator());
    }
    public void Clear()
    {
      m_InternalCOMObject.Clear();
    }

    /// <summary>
    /// Add returns null when the COM Add returns null, and otherwise a new wrapper. The name is
    /// forwarded unchecked.
    /// </summary>
    public RegionTemplateLink Add(System.String Name)
    {
      Zendelor.DCID.Interop.IRegionTemplateLink comObject = m_InternalCOMObject.Add(Name);
      if (comObject == null)
      {
        return null;
      }
      return new RegionTemplateLink(comObject);
    }

    public void Remove(System.String Name)
    {
      m_InternalCOMObject.Remove(Name);
    }

  }

}
