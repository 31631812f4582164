/*
 * Wraps one COM region template using the same pass-through pattern as Region. Scalars are
 * forwarded, enums are cast by numeric value, and object-valued members return a fresh wrapper or
 * null. Beyond what Region has, it carries NoROI, VerifyParameter, Scripts, IsTableColumn and a
 * writable RegionKind. Its parameters are exposed as RegionParameterTemplate rather than
 * RegionParameter. Only the COM reference and the CustomNode helper are held, so two
 * RegionTemplate objects around one COM template see the same data.
 */
using System;
using Zendelor.AddIn.LibDGraph2;

namespace Zendelor.AddIn.DCID
{
  [CLSCompliant(true)]
  [System.Runtime.InteropServices.ComVisible(false)]
  public class RegionTemplate
  {
    [CLSCompliant(false)]
    public RegionTemplate(Zendelor.DCID.Interop.IRegionTemplate value)
    {
      this.m_InternalCOMObject = value;
      // Built once here and reused by every CustomNode read. It works through this owner's COM
      // reference.
      m_CustomNodeIndexer = new CustomNodeIndexer(this);
    }

    [CLSCompliant(false)]
    internal Zendelor.DCID.Interop.IRegionTemplate m_InternalCOMObject;

    public System.String Name
    {
      get
      {
        return m_InternalCOMObject.Name;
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

    internal CustomNodeIndexer m_CustomNodeIndexer;

    public class CustomNodeIndexer
    {
      private RegionTemplate m_Owner;
      public CustomNodeIndexer(RegionTemplate Owner)
      {
        this.m_Owner = Owner;
      }
      /// <summary>
      /// Get reads the COM node twice, once for the null test and once to wrap it, and returns null
      /// if there is no node. Set forwards null as null. Otherwise it stores the DGraph's inner COM
      /// object, not the wrapper.
      /// </summary>
      public DGraph this[System.String Name]
      {
        get
        {
          if (m_Owner.m_InternalCOMObject.get_CustomNode(Name) == null)
          {
            return null;
          }
          return new DGraph(m_Owner.m_InternalCOMObject.get_CustomNode(Name));
        }
        set
        {
          if (value == null)
          {
            m_Owner.m_InternalCOMObject.set_CustomNode(Name, null);
          }
          else
          {
            m_Owner.m_InternalCOMObject.set_CustomNode(Name, value.m_InternalCOMObject);
          }
        }
      }

    }
    public CustomNodeIndexer CustomNode
    {
      get
      {
        return m_CustomNodeIndexer;
      }
    }

    public Zendelor.AddIn.DCID.ERegionType RegionType
    {
      get
      {
        return (Zendelor.AddIn.DCID.ERegionType)m_InternalCOMObject.RegionType;
      }
    }
    public Zendelor.AddIn.DCID.ValidationScheme ValidationScheme
    {
      get
      {
        if (m_InternalCOMObject.ValidationScheme == null)
        {
          return null;
        }
        return new ValidationScheme(m_InternalCOMObject.ValidationScheme);
      }
    }
    public Zendelor.AddIn.DCID.CheckScheme CheckScheme
    {
      get
      {
        if (m_InternalCOMObject.CheckScheme == null)
        {
          return null;
        }
        return new CheckScheme(m_InternalCOMObject.CheckScheme);
      }
    }
    public Zendelor.AddIn.DCID.RegionParameterTemplate RegionParameter
    {
      get
      {
        // No null test here. A RegionParameterTemplate wrapper is created whatever the COM
        // property holds.
        return new RegionParameterTemplate(m_InternalCOMObject.RegionParameter);
      }
    }
    public System.Boolean NoROI
    {
      get
      {
        return m_InternalCOMObject.NoROI;
      }
      set { m_InternalCOMObject.NoROI = value; }
    }
    public Zendelor.AddIn.DCID.VerifyRegion VerifyParameter
    {
      get
      {
        if (m_InternalCOMObject.VerifyParameter == null)
        {
          return null;
        }
        // Each read makes a new VerifyRegion wrapper, or returns null when the COM side has none.
        return new VerifyRegion(m_InternalCOMObject.VerifyParameter);
      }
    }
    public Zendelor.AddIn.DCID.CATFunctions Semantics
    {
      get
      {
        if (m_InternalCOMObject.Semantics == null)
        {
          return null;
        }
        return new CATFunctions(m_InternalCOMObject.Semantics);
      }
    }
    public System.String[] InputFormats
    {
      get
      {
        // The variant from COM is turned into a string array by Converter. The setter passes the
        // array through unconverted.
        return Converter.ConvertVariantToStringArray(m_InternalCOMObject.InputFormats);
      }
      set { m_InternalCOMObject.InputFormats = value; }
    }
    public Zendelor.AddIn.DCID.Scripts Scripts
    {
      get
      {
        if (m_InternalCOMObject.Scripts == null)
        {
          return null;
        }
        // The returned Scripts wraps the COM collection obtained on this read. A new wrapper is
        // made per access.
        return new Scripts(m_InternalCOMObject.Scripts);
      }
    }
    public System.Boolean RecoActive
    {
      get
      {
        return m_InternalCOMObject.RecoActive;
      }
      set { m_InternalCOMObject.RecoActive = value; }
    }
    public System.Boolean IsTableColumn
    {
      get
      {
        return m_InternalCOMObject.IsTableColumn;
      }
      set { m_InternalCOMObject.IsTableColumn = value; }
    }
    public Zendelor.AddIn.DCID.EPageAffinityMode PageAffinity
    {
      get
      {
        return (Zendelor.AddIn.DCID.EPageAffinityMode)m_InternalCOMObject.PageAffinity;
      }
      // Both directions are numeric casts between the add-in and interop EPageAffinityMode, with
      // no range check.
      set { m_InternalCOMObject.PageAffinity = (Zendelor.DCID.Interop.EPageAffinityMode)value; }
    }
    public Zendelor.AddIn.DCID.ERegionKind RegionKind
    {
      get
      {
        return (Zendelor.AddIn.DCID.ERegionKind)m_InternalCOMObject.RegionKind;
      }
      // Setting casts to the interop ERegionKind by number. A value outside the add-in enum is
      // passed on unchanged.
      set { m_InternalCOMObject.RegionKind = (Zendelor.DCID.Interop.ERegionKind)value; }
    }

    public void Rename(System.String NewName)
    {
      // This is the only way to change Name here, since Name is read-only.
      m_InternalCOMObject.Rename(NewName);
    }
  }
  
}
