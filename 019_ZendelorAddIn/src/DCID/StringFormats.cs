/*
 * Exposes a COM collection of string formats as a .NET enumerable keyed by name. Every member
 * forwards to the held COM reference. Returned items are wrapped in new StringFormat objects, and
 * null COM results are passed back as null.
 */
using System;
using System.Collections.Generic;

namespace Zendelor.AddIn.DCID
{
  [System.Runtime.InteropServices.ComVisible(false)]
  [CLSCompliant(true)]
  public class StringFormats : System.Collections.IEnumerable
  {
    [CLSCompliant(false)]
    public StringFormats(Zendelor.DCID.Interop.IStringFormats value)
    {
      this.m_InternalCOMObject = value;
      // Made once and shared by every ItemExists read. It works through this owner's COM
      // reference.
      m_ItemExistsIndexer = new ItemExistsIndexer(this);
    }

    [CLSCompliant(false)]
    internal Zendelor.DCID.Interop.IStringFormats m_InternalCOMObject;

    /// <summary>
    /// The COM indexer is called twice, first to test for null, then to wrap.
    /// </summary>
    public StringFormat this[System.String Name]
    {
      get
      {
        if (this.m_InternalCOMObject[Name] == null)
        {
          return null;
        }
        return new StringFormat(this.m_InternalCOMObject[Name]);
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
      private StringFormats m_Owner;
      public ItemExistsIndexer(StringFormats Owner)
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
      return new StringFormatsEnumerator(m_InternalCOMObject.GetEnumerator());
    }
    public void Clear()
    {
      m_InternalCOMObject.Clear();
    }

    /// <summary>
    /// The add-in EStringFormat is cast to the interop enum by number. This is the only place the
    /// format's Type is set, since StringFormat.Type has no setter.
    /// </summary>
    public StringFormat Create(System.String Name, Zendelor.AddIn.DCID.EStringFormat Type)
    {
      Zendelor.DCID.Interop.IStringFormat comObject = m_InternalCOMObject.Create(Name, (Zendelor.DCID.Interop.EStringFormat)Type);
      if (comObject == null)
      {
        return null;
      }
      return new StringFormat(comObject);
    }

    /// <summary>
    /// Removes by name through COM. StringFormat wrappers already handed out keep their COM
    /// references.
    /// </summary>
    public void Remove(System.String Name)
    {
      m_InternalCOMObject.Remove(Name);
    }

  }

}
