/*
 * Presents one COM region as a .NET object. Scalar values such as Tag, ImageIndex, RotationDegree
 * and the Override flags are read and written straight through. Enumerations are cast between the
 * add-in and interop enum types by numeric value. Object-valued properties build a new wrapper on
 * every read, or return null when the COM property is null. CustomNode gives a name-indexed view
 * of graph nodes and unwraps a DGraph to its COM object on write. Apart from the COM reference and
 * the indexer helper nothing is stored, so each read reflects the current COM state.
 */
using System;
using Zendelor.AddIn.LibDGraph2;

namespace Zendelor.AddIn.DCID
{
  [CLSCompliant(true)]
  [System.Runtime.InteropServices.ComVisible(false)]
  public class Region
  {
    [CLSCompliant(false)]
    public Region(Zendelor.DCID.Interop.IRegion value)
    {
      this.m_InternalCOMObject = value;
      // Created once per Region. The helper keeps a back reference to this owner and goes through
      // its m_InternalCOMObject on every access, so it never holds a copy of its own.
      m_CustomNodeIndexer = new CustomNodeIndexer(this);
    }

    [CLSCompliant(false)]
    internal Zendelor.DCID.Interop.IRegion m_InternalCOMObject;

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
      private Region m_Owner;
      public CustomNodeIndexer(Region Owner)
      {
        this.m_Owner = Owner;
      }
      /// <summary>
      /// The getter calls get_CustomNode twice, first to test for null and then to wrap the result
      /// in a new DGraph. The setter passes null through when given null. Otherwise it stores the
      /// DGraph's own m_InternalCOMObject, so the assigned graph must be one built around a COM
      /// object.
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
        // The cast maps by numeric value only. An interop value with no add-in counterpart comes
        // through as an unnamed ERegionType value rather than raising an error.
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
    public Zendelor.AddIn.DCID.RegionParameter RegionParameter
    {
      get
      {
        // Unlike the other object-valued properties, this one makes no null test. A
        // RegionParameter wrapper is returned even if the COM property is null.
        return new RegionParameter(m_InternalCOMObject.RegionParameter);
      }
    }
    public Zendelor.AddIn.DCID.RegionTemplate Template
    {
      get
      {
        if (m_InternalCOMObject.Template == null)
        {
          return null;
        }
        return new RegionTemplate(m_InternalCOMObject.Template);
      }
    }
    public Zendelor.AddIn.DCID.RegionTemplateLink TemplateLink
    {
      get
      {
        if (m_InternalCOMObject.TemplateLink == null)
        {
          return null;
        }
        return new RegionTemplateLink(m_InternalCOMObject.TemplateLink);
      }
    }
    public Zendelor.AddIn.DCID.Page Page
    {
      get
      {
        if (m_InternalCOMObject.Page == null)
        {
          return null;
        }
        return new Page(m_InternalCOMObject.Page);
      }
    }
    public System.Boolean ReferenceExists
    {
      get
      {
        return m_InternalCOMObject.ReferenceExists;
      }
    }
    public System.Int32 ImageIndex
    {
      get
      {
        return m_InternalCOMObject.ImageIndex;
      }
      set { m_InternalCOMObject.ImageIndex = value; }
    }
    public System.Boolean OverrideValidationScheme
    {
      get
      {
        return m_InternalCOMObject.OverrideValidationScheme;
      }
      set { m_InternalCOMObject.OverrideValidationScheme = value; }
    }
    public System.Boolean OverrideCheckScheme
    {
      get
      {
        return m_InternalCOMObject.OverrideCheckScheme;
      }
      set { m_InternalCOMObject.OverrideCheckScheme = value; }
    }
    public System.String AlternativeRegion
    {
      get
      {
        return m_InternalCOMObject.AlternativeRegion;
      }
      set { m_InternalCOMObject.AlternativeRegion = value; }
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
        // Reads go through Converter to turn the COM variant into a string array. The setter hands
        // the .NET array to COM as it is.
        return Converter.ConvertVariantToStringArray(m_InternalCOMObject.InputFormats);
      }
      set { m_InternalCOMObject.InputFormats = value; }
    }
    public System.Boolean OverrideSemantics
    {
      get
      {
        return m_InternalCOMObject.OverrideSemantics;
      }
      set { m_InternalCOMObject.OverrideSemantics = value; }
    }
    public System.Boolean RecoActive
    {
      get
      {
        return m_InternalCOMObject.RecoActive;
      }
      set { m_InternalCOMObject.RecoActive = value; }
    }
    public Zendelor.AddIn.DCID.EPageAffinityMode PageAffinity
    {
      get
      {
        return (Zendelor.AddIn.DCID.EPageAffinityMode)m_InternalCOMObject.PageAffinity;
      }
      // Writes cast the add-in value back to the interop EPageAffinityMode by number, mirroring
      // the getter.
      set { m_InternalCOMObject.PageAffinity = (Zendelor.DCID.Interop.EPageAffinityMode)value; }
    }
    public System.Int32 RotationDegree
    {
      get
      {
        return m_InternalCOMObject.RotationDegree;
      }
      set { m_InternalCOMObject.RotationDegree = value; }
    }

    public void Rename(System.String NewName)
    {
      // Name has no setter, so renaming through this wrapper goes only via this call. The new name
      // is passed unchecked.
      m_InternalCOMObject.Rename(NewName);
    }
  }
  
}
