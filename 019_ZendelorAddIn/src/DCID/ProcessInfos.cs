/*
 * Exposes a COM collection of process infos as a .NET enumerable keyed by name. Name lookup,
 * Count, the existence test, Create, Remove and Clear are all forwarded to the one held COM
 * reference. Each COM item handed back is wrapped in a new ProcessInfo, and a null COM result
 * comes back as null. The ItemExists helper and the COM reference are the only state this class
 * keeps.
 */
using System;
using System.Collections.Generic;

namespace Zendelor.AddIn.DCID
{
  [System.Runtime.InteropServices.ComVisible(false)]
  [CLSCompliant(true)]
  public class ProcessInfos : System.Collections.IEnumerable
  {
    [CLSCompliant(false)]
    public ProcessInfos(Zendelor.DCID.Interop.IProcessInfos value)
    {
      this.m_InternalCOMObject = value;
      // The helper is built once and returned by every ItemExists read. It reaches the collection
      // through this owner's COM reference at each lookup.
      m_ItemExistsIndexer = new ItemExistsIndexer(this);
    }

    [CLSCompliant(false)]
    internal Zendelor.DCID.Interop.IProcessInfos m_InternalCOMObject;

    /// <summary>
    /// The COM indexer is read twice, once for the null test and once to wrap. Two reads of one
    /// name give two distinct ProcessInfo objects.
    /// </summary>
    public ProcessInfo this[System.String Name]
    {
      get
      {
        if (this.m_InternalCOMObject[Name] == null)
        {
          return null;
        }
        return new ProcessInfo(this.m_InternalCOMObject[Name]);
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
      private ProcessInfos m_Owner;
      public ItemExistsIndexer(ProcessInfos Owner)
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
      return new ProcessInfosEnumerator(m_InternalCOMObject.GetEnumerator());
    }

    public void Clear()
    {
      m_InternalCOMObject.Clear();
    }

    public ProcessInfo Create(System.String Name)
    {
      Zendelor.DCID.Interop.IProcessInfo comObject = m_InternalCOMObject.Create(Name);
      if (comObject == null)
      {
        return null;
      }
      return new ProcessInfo(comObject);
    }

    public void Remove(System.String Name)
    {
      m_InternalCOMObject.Remove(Name);
    }

  }

}
