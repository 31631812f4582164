using System;

namespace Zendelor.AddIn.DCID
{
  /// <summary>
  /// Validation rules for a value; each property reads or writes the engine directly.
  /// </summary>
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

    public System.Boolean AllowEmpty
    {
      get
      {
        System.Boolean temp;
        temp = m_InternalCOMObject.AllowEmpty;
        return temp;
      }
      set { m_InternalCOMObject.AllowEmpty = value; }
    }
    public System.Boolean AllowRejects
    {
      get
      {
        System.Boolean temp;
        temp = m_InternalCOMObject.AllowRejects;
        return temp;
      }
      set { m_InternalCOMObject.AllowRejects = value; }
    }
    /// <summary>
    /// This flag and the settings below are passed unchecked to the engine; any range, such as
    /// MinLength not exceeding MaxLength, is not enforced here.
    /// </summary>
    public System.Boolean UseBuiltinRule
    {
      get
      {
        System.Boolean temp;
        temp = m_InternalCOMObject.UseBuiltinRule;
        return temp;
      }
      set { m_InternalCOMObject.UseBuiltinRule = value; }
    }
    /// <summary>
    /// Returns null when there is no function; setting null clears it in the engine.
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
          // Only the inner engine object is stored, so the wrapper passed in is not kept.
          m_InternalCOMObject.CATFunction = value.m_InternalCOMObject;
        }
      }
    }
    public System.String Format
    {
      get
      {
        System.String temp = null;
        temp = m_InternalCOMObject.Format;
        return temp;
      }
      set { m_InternalCOMObject.Format = value; }
    }
    public System.Int32 DBLeadingZeros
    {
      get
      {
        System.Int32 temp;
        temp = m_InternalCOMObject.DBLeadingZeros;
        return temp;
      }
      set { m_InternalCOMObject.DBLeadingZeros = value; }
    }
    public System.Boolean DBIgnoreCase
    {
      get
      {
        System.Boolean temp;
        temp = m_InternalCOMObject.DBIgnoreCase;
        return temp;
      }
      set { m_InternalCOMObject.DBIgnoreCase = value; }
    }
    public System.Int32 MinLength
    {
      get
      {
        System.Int32 temp;
        temp = m_InternalCOMObject.MinLength;
        return temp;
      }
      set { m_InternalCOMObject.MinLength = value; }
    }
    public System.Int32 MaxLength
    {
      get
      {
        System.Int32 temp;
        temp = m_InternalCOMObject.MaxLength;
        return temp;
      }
      set { m_InternalCOMObject.MaxLength = value; }
    }

    /// <summary>
    /// Copies from another scheme through the engine; a null argument is passed on as null and does
    /// not throw here.
    /// </summary>
    public void Assign(Zendelor.AddIn.DCID.ValidationScheme pIValidationScheme)
    {
      m_InternalCOMObject.Assign(ReferenceEquals(pIValidationScheme, null) ? null : pIValidationScheme.m_InternalCOMObject);
    }
  }
  
}
