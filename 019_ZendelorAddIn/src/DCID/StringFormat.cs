using System;

namespace Zendelor.AddIn.DCID
{
  /// <summary>
  /// A named string format; Name and Type are read-only here.
  /// </summary>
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
        System.String temp;
        temp = m_InternalCOMObject.Name;
        return temp;
      }
    }

    /// <summary>
    /// The expression is stored as given; it is neither checked nor compiled here.
    /// </summary>
    public System.String RegularExpression
    {
      get
      {
        System.String temp = null;
        temp = m_InternalCOMObject.RegularExpression;
        return temp;
      }
      set { m_InternalCOMObject.RegularExpression = value; }
    }
    public System.String Description
    {
      get
      {
        System.String temp = null;
        temp = m_InternalCOMObject.Description;
        return temp;
      }
      set { m_InternalCOMObject.Description = value; }
    }
    /// <summary>
    /// The type is fixed when the format is created through StringFormats.Create.
    /// </summary>
    public Zendelor.AddIn.DCID.EStringFormat Type
    {
      get
      {
        Zendelor.AddIn.DCID.EStringFormat temp;
        temp = (Zendelor.AddIn.DCID.EStringFormat)m_InternalCOMObject.Type;
        return temp;
      }
    }
    public System.String Tag
    {
      get
      {
        System.String temp = null;
        temp = m_InternalCOMObject.Tag;
        return temp;
      }
      set { m_InternalCOMObject.Tag = value; }
    }
    public System.String DisplayName
    {
      get
      {
        System.String temp = null;
        temp = m_InternalCOMObject.DisplayName;
        return temp;
      }
      set { m_InternalCOMObject.DisplayName = value; }
    }
  }

}
