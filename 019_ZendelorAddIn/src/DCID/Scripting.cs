/*
 * Wraps a COM scripting object. Languages and DataEvents each return a new wrapper per read, or
 * null when COM has none. EncryptionMode is cast by numeric value between the add-in and interop
 * ECIDScriptEncryptionMode in both directions.
 */
using System;

namespace Zendelor.AddIn.DCID
{
  [System.Runtime.InteropServices.ComVisible(false)]
  [CLSCompliant(true)]
  public class Scripting
  {
    [CLSCompliant(false)]
    public Scripting(Zendelor.DCID.Interop.IScripting value)
    {
      this.m_InternalCOMObject = value;
    }

    [CLSCompliant(false)]
    internal Zendelor.DCID.Interop.IScripting m_InternalCOMObject;

    public Zendelor.AddIn.DCID.Languages Languages
    {
      get
      {
        if (m_InternalCOMObject.Languages == null)
        {
          return null;
        }
        return new Languages(m_InternalCOMObject.Languages);
      }
    }
    public Zendelor.AddIn.DCID.DataEvents DataEvents
    {
      get
      {
        if (m_InternalCOMObject.DataEvents == null)
        {
          return null;
        }
        return new DataEvents(m_InternalCOMObject.DataEvents);
      }
    }
    public Zendelor.AddIn.DCID.ECIDScriptEncryptionMode EncryptionMode
    {
      get
      {
        return (Zendelor.AddIn.DCID.ECIDScriptEncryptionMode)m_InternalCOMObject.EncryptionMode;
      }
      // The setter casts to the interop enum without a range check, so any numeric add-in value is
      // passed on.
      set { m_InternalCOMObject.EncryptionMode = (Zendelor.DCID.Interop.ECIDScriptEncryptionMode)value; }
    }
  }

}
