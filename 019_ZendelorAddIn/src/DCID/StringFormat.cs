/*
 * Wraps one COM string format. RegularExpression, Description, Tag and DisplayName are read and
 * written straight through. Name and Type are read-only here. Type is cast from the interop enum
 * by numeric value.
 */
using System;

namespace Zendelor.AddIn.DCID
{
  [System.Runtime.InteropServices.ComVisible(false)]
  [CLSCompliant(true)]
  public class StringFormat
  {
    [CLSCompliant(false)]
    public StringFormat(Zendelor.DCID.Interop.IStringFormat value)
    {
      this.m_InternalCOMObject = value;
    }

    [CLSCompliant(false)]
    internal Zendelor.DCID.Interop.IStringFormat m_InternalCOMObject;

    public System.String Name
    {
      get
      {
        return m_InternalCOMObject.Name;
      }
    }

    public System.String RegularExpression
    {
      get
      {
        return m_InternalCOMObject.RegularExpression;
      }
      set { m_InternalCOMObject.RegularExpression = value; }
    }
    public System.String Description
    {
      get
      {
        return m_InternalCOMObject.Description;
      }
      set { m_InternalCOMObject.Description = value; }
    }
    /// <summary>
    /// Read-only: the kind is fixed at StringFormats.Create, which takes it as an argument. An
    /// interop value outside the add-in enum comes through as an unnamed value.
    /// </summary>
    public Zendelor.AddIn.DCID.EStringFormat Type
    {
      get
      {
        return (Zendelor.AddIn.DCID.EStringFormat)m_InternalCOMObject.Type;
      }
    }
    public System.String Tag
    {
      get
      {
        return m_InternalCOMObject.Tag;
      }
      set { m_InternalCOMObject.Tag = value; }
    }
    public System.String DisplayName
    {
      get
      {
        return m_InternalCOMObject.DisplayName;
      }
      set { m_InternalCOMObject.DisplayName = value; }
    }
  }

}
