/*
 * Exposes a COM collection of regions as a .NET enumerable keyed by name. All members forward to
 * the held COM reference. Each returned COM region is wrapped in a new Region, and null COM
 * results are returned as null.
 */
using System;
using System.Collections.Generic;

namespace Zendelor.AddIn.DCID
{
  [System.Runtime.InteropServices.ComVisible(false)]
  [CLSCompliant(true)]
  public class Regions : System.Collections.IEnumerable
  {
    [CLSCompliant(false)]
    public Regions(Zendelor.DCID.Interop.IRegions value)
    {
      this.m_InternalCOMObject = value;
      // One helper per collection. It reads through this owner's COM reference at each lookup.
      m_ItemExistsIndexer = new ItemExistsIndexer(this);
    }

    [CLSCompliant(false)]
    internal Zendelor.DCID.Interop.IRegions m_InternalCOMObject;

    /// <summary>
    /// The COM indexer is read once for the null test and again to build the Region.
    /// </summary>
    public Region this[System.String Name]
    {
      get
      {
        if (this.m_InternalCOMObject[Name] == null)
        {
          return null;
        }
        return new Region(this.m_InternalCOMObject[Name]);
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
      private Regions m_Owner;
      public ItemExistsIndexer(Regions Owner)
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
      return new RegionsEnumerator(m_InternalCOMObject.GetEnumerator());
    }
    public void Clear()
    {
      m_InternalCOMObject.Clear();
    }

    /// <summary>
    /// Both strings are passed to COM unchanged. The result is null when COM returns null,
    /// otherwise a new Region wrapping the created COM region.
    /// </summary>
    public Region Create(System.String Name, System.String TemplateName)
    {
      Zendelor.DCID.Interop.IRegion comObject = m_InternalCOMObject.Create(Name, TemplateName);
      if (comObject == null)
      {
        return null;
      }
      return new Region(comObject);
    }

    public void Remove(System.String Name)
    {
      m_InternalCOMObject.Remove(Name);
    }

  }

}
