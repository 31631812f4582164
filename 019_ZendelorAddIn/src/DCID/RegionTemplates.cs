/*
 * Exposes a COM collection of region templates as a .NET enumerable keyed by name. Lookup, Count,
 * ItemExists, Create, Remove and Clear go straight through the held COM reference. Each template
 * returned is wrapped in a new RegionTemplate, and null results stay null.
 */
using System;
using System.Collections.Generic;

namespace Zendelor.AddIn.DCID
{
  [System.Runtime.InteropServices.ComVisible(false)]
  [CLSCompliant(true)]
  public class RegionTemplates : System.Collections.IEnumerable
  {
    [CLSCompliant(false)]
    public RegionTemplates(Zendelor.DCID.Interop.IRegionTemplates value)
    {
      this.m_InternalCOMObject = value;
      // The helper is made once and returned by every ItemExists read. It works through this
      // owner's COM reference.
      m_ItemExistsIndexer = new ItemExistsIndexer(this);
    }

    [CLSCompliant(false)]
    internal Zendelor.DCID.Interop.IRegionTemplates m_InternalCOMObject;

    /// <summary>
    /// Two COM indexer reads happen per call, one to test for null and one to wrap.
    /// </summary>
    public RegionTemplate this[System.String Name]
    {
      get
      {
        if (this.m_InternalCOMObject[Name] == null)
        {
          return null;
        }
        return new RegionTemplate(this.m_InternalCOMObject[Name]);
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
      private RegionTemplates m_Owner;
      public ItemExistsIndexer(RegionTemplates Owner)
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
      return new RegionTemplatesEnumerator(m_InternalCOMObject.GetEnumerator());
    }
    public void Clear()
    {
      m_InternalCOMObject.Clear();
    }

    /// <summary>
    /// The add-in ERegionType is cast to the interop enum by numeric value before the call. A null
    /// COM result is returned as null rather than wrapped.
    /// </summary>
    public RegionTemplate Create(System.String Name, Zendelor.AddIn.DCID.ERegionType Type)
    {
      Zendelor.DCID.Interop.IRegionTemplate comObject = m_InternalCOMObject.Create(Name, (Zendelor.DCID.Interop.ERegionType)Type);
      if (comObject == null)
      {
        return null;
      }
      return new RegionTemplate(comObject);
    }

    /// <summary>
    /// Remove and Clear act directly on the COM collection. Wrappers obtained earlier still hold
    /// their own COM references.
    /// </summary>
    public void Remove(System.String Name)
    {
      m_InternalCOMObject.Remove(Name);
    }

  }

}
