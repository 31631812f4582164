/*
 * Exposes a COM collection of scripts as a .NET enumerable keyed by name. Lookup, Count,
 * ItemExists, Create, Remove and Clear all forward to the held COM reference. Each script is
 * wrapped in a new Script, and null COM results come back as null.
 */
using System;
using System.Collections.Generic;

namespace Zendelor.AddIn.DCID
{
  [System.Runtime.InteropServices.ComVisible(false)]
  [CLSCompliant(true)]
  public class Scripts : System.Collections.IEnumerable
  {
    [CLSCompliant(false)]
    public Scripts(Zendelor.DCID.Interop.IScripts value)
    {
      this.m_InternalCOMObject = value;
      // The single ItemExists helper for this collection. It looks through this owner's COM
      // reference.
      m_ItemExistsIndexer = new ItemExistsIndexer(this);
    }

    [CLSCompliant(false)]
    internal Zendelor.DCID.Interop.IScripts m_InternalCOMObject;

    /// <summary>
    /// Two COM indexer reads per call: one for the null test, one for the wrapper.
    /// </summary>
    public Script this[System.String Name]
    {
      get
      {
        if (this.m_InternalCOMObject[Name] == null)
        {
          return null;
        }
        return new Script(this.m_InternalCOMObject[Name]);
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
      private Scripts m_Owner;
      public ItemExistsIndexer(Scripts Owner)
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
      return new ScriptsEnumerator(m_InternalCOMObject.GetEnumerator());
    }
    public void Clear()
    {
      m_InternalCOMObject.Clear();
    }

    public Script Create(System.String Name)
    {
      // The COM Create is typed to return Interop.Script rather than an interface type, and that
      // value is handed to the Script constructor. A null result yields null.
      Zendelor.DCID.Interop.Script comObject = m_InternalCOMObject.Create(Name);
      if (comObject == null)
      {
        return null;
      }
      return new Script(comObject);
    }

    public void Remove(System.String Name)
    {
      m_InternalCOMObject.Remove(Name);
    }

  }

}
