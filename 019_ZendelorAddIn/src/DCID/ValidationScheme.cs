/*
 * Wraps a COM validation scheme. Flags, Format and length and database settings are read and
 * written straight through. CATFunction is wrapped on read and unwrapped on write, and Assign
 * copies another scheme into this one through COM.
 */
using System;

namespace Zendelor.AddIn.DCID
{
  [System.Runtime.InteropServices.ComVisible(false)]
  [CLSCompliant(true)]
  public class ValidationScheme
  {
    [CLSCompliant(false)]
    public ValidationScheme(Zendelor.DCID.Interop.IValidationScheme value)
    {
      this.m_InternalCOMObject = value;
    }

    [CLSCompliant(false)]
    internal Zendelor.DCID.Interop.IValidationScheme m_InternalCOMObject;

    /// <summary>
    /// All scalar properties here write straight to COM with no range or consistency checks.
    /// MinLength can be set above MaxLength, and DBLeadingZeros can be negative, without error at
    /// this layer.
    /// </summary>
    public System.Boolean AllowEmpty
    {
      get
      {
        return m_InternalCOMObject.AllowEmpty;
      }
      set { m_InternalCOMObject.AllowEmpty = value; }
    }
    public System.Boolean AllowRejects
    {
      get
      {
        return m_InternalCOMObject.AllowRejects;
      }
      set { m_InternalCOMObject.AllowRejects = value; }
    }
    public System.Boolean UseBuiltinRule
    {
      get
      {
        return m_InternalCOMObject.UseBuiltinRule;
      }
      set { m_InternalCOMObject.UseBuiltinRule = value; }
    }
    /// <summary>
    /// Get returns a new CATFunction per read, or null when COM has none. Set passes null through
    /// for a null value. Otherwise it stores the wrapper's own COM object, so only COM-backed
    /// CATFunction instances can be assigned.
    /// </summary>
    public Zendelor.AddIn.DCID.CATFunction CATFunction
    {
      get
      {
        if (m_InternalCOMObject.CATFunction == null)
        {
          return null;
        }
        return new CATFunction(m_InternalCOMObject.CATFunction);
      }
      set
      {
        if (value == null)
        {
          m_InternalCOMObject.CATFunction = null;
        }
        else
        {
          m_InternalCOMObject.CATFunction = value.m_InternalCOMObject;
        }
      }
    }
    public System.String Format
    {
      get
      {
        return m_InternalCOMObject.Format;
      }
      set { m_InternalCOMObject.Format = value; }
    }
    public System.Int32 DBLeadingZeros
    {
      get
      {
        return m_InternalCOMObject.DBLeadingZeros;
      }
      set { m_InternalCOMObject.DBLeadingZeros = value; }
    }
    public System.Boolean DBIgnoreCase
    {
      get
      {
        return m_InternalCOMObject.DBIgnoreCase;
      }
      set { m_InternalCOMObject.DBIgnoreCase = value; }
    }
    /// <summary>
    /// MinLength and MaxLength are independent settings. No ordering between them is enforced here.
    /// </summary>
    public System.Int32 MinLength
    {
      get
      {
        return m_InternalCOMObject.MinLength;
      }
      set { m_InternalCOMObject.MinLength = value; }
    }
    public System.Int32 MaxLength
    {
      get
      {
        return m_InternalCOMObject.MaxLength;
      }
      set { m_InternalCOMObject.MaxLength = value; }
    }

    /// <summary>
    /// A null argument is mapped to a null COM reference. Otherwise the inner COM object of the
    /// given scheme is passed. ReferenceEquals is used so that no == overload on ValidationScheme
    /// affects the null test.
    /// </summary>
    public void Assign(Zendelor.AddIn.DCID.ValidationScheme pIValidationScheme)
    {
      m_InternalCOMObject.Assign(ReferenceEquals(pIValidationScheme, null) ? null : pIValidationScheme.m_InternalCOMObject);
    }
  }
  
}
