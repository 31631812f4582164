/*
 * Forwards CurrentItem and Next to a COM iterator over region-template links. CurrentItem wraps
 * the COM link in a new RegionTemplateLink, or gives null when the COM property is null.
 */
using System;

namespace Zendelor.AddIn.DCID
{
  [System.Runtime.InteropServices.ComVisible(false)]
  [CLSCompliant(true)]
  public class RegionTemplateLinkIterator
  {
    [CLSCompliant(false)]
    public RegionTemplateLinkIterator(Zendelor.DCID.Interop.IRegionTemplateLinkIterator value)
    {
      this.m_InternalCOMObject = value;
    }

    [CLSCompliant(false)]
    internal Zendelor.DCID.Interop.IRegionTemplateLinkIterator m_InternalCOMObject;

    public Zendelor.AddIn.DCID.RegionTemplateLink CurrentItem
    {
      get
      {
        // CurrentItem on the COM object is read twice: once for the null test, once for the
        // wrapper.
        if (m_InternalCOMObject.CurrentItem == null)
        {
          return null;
        }
        return new RegionTemplateLink(m_InternalCOMObject.CurrentItem);
      }
    }
    public void Next()
    {
      m_InternalCOMObject.Next();
    }
  }
  
}
