/*
 * Thin .NET wrappers over the DCID interop COM interfaces. Each class keeps one interface in
 * m_InternalCOMObject and forwards every property and method to it. Enums are converted by plain
 * casts, and child interfaces are turned into new wrapper objects. The collection wrappers look
 * items up by name, except PageTypeSets, which uses a position; they return null instead of
 * wrapping a null interface, and they hand their COM enumerators to matching enumerator classes.
 * Small nested indexer objects serve the ItemExists[name] and CustomNode[name] syntax; each is
 * created once in its owner's constructor and holds a reference back to that owner. Apart from
 * those helpers nothing is cached, so every read goes to the COM object and every read of a child
 * builds a fresh wrapper.
 */
using System;

namespace Zendelor.AddIn.DCID
{
  using Interop = global::Zendelor.DCID.Interop;

  #region MasterDataTable

  /// <summary>
  /// Wraps one master-data table. Name is read-only and changes only through Rename, while Tag,
  /// DisplayName and IsInternal are written straight to the COM object. ComVisible(false) keeps the
  /// wrapper out of COM type export. The constructor's CLSCompliant(false) exempts only the member
  /// whose parameter is the raw interop interface, so the class as a whole can stay CLS-compliant.
  /// </summary>
  [System.Runtime.InteropServices.ComVisible(false)]
  [System.CLSCompliant(true)]
  public class MasterDataTable
  {
    // Fields
    internal Interop.IMasterDataTable m_InternalCOMObject;

    // Methods
    [CLSCompliant(false)]
    public MasterDataTable(Interop.IMasterDataTable value)
    {
      // The interface is stored as given and not checked. A null argument shows up only at the
      // first member access, as a NullReferenceException.
      this.m_InternalCOMObject = value;
    }

    // Properties
    public string Name
    {
      get
      {
        // There is no setter; callers rename through Rename, which the COM object handles.
        return this.m_InternalCOMObject.Name;
      }
    }

    public string Tag
    {
      get
      {
        return this.m_InternalCOMObject.Tag;
      }
      set
      {
        this.m_InternalCOMObject.Tag = value;
      }
    }

    public MasterDataColumns MasterDataColumns
    {
      get
      {
        // Testing first means a missing column collection comes back as null rather than as a
        // wrapper around null, so callers can null-check the result directly.
        if (this.m_InternalCOMObject.MasterDataColumns == null)
        {
          return null;
        }
        // Each read builds a new MasterDataColumns. Two reads are different .NET objects even when
        // they wrap the same interface, so compare contents, not references.
        return new MasterDataColumns(this.m_InternalCOMObject.MasterDataColumns);
      }
    }

    public string DisplayName
    {
      get
      {
        return this.m_InternalCOMObject.DisplayName;
      }
      set
      {
        this.m_InternalCOMObject.DisplayName = value;
      }
    }

    public bool IsInternal
    {
      get
      {
        return this.m_InternalCOMObject.IsInternal;
      }
      set
      {
        this.m_InternalCOMObject.IsInternal = value;
      }
    }

    // Methods
    public void Rename(string NewName)
    {
      // The new name is forwarded unchanged. Empty or duplicate names are not checked here, and a
      // failing COM call surfaces as a COMException.
      this.m_InternalCOMObject.Rename(NewName);
    }
  }

  #endregion

  #region MasterDataTables

  /// <summary>
  /// Named collection of master-data tables. Lookup, Create, Remove, Clear and Count all go to the
  /// COM collection on each call, so results always reflect its current state.
  /// </summary>
  [System.Runtime.InteropServices.ComVisible(false)]
  [System.CLSCompliant(true)]
  public class MasterDataTables : System.Collections.IEnumerable
  {
    // Fields
    internal Interop.IMasterDataTables m_InternalCOMObject;
    /// <summary>
    /// Stands in for a named indexed property. C# has no ItemExists[name] property syntax, so a
    /// separate object with its own indexer provides it.
    /// </summary>
    internal ItemExistsIndexer m_ItemExistsIndexer;

    // Methods
    [CLSCompliant(false)]
    public MasterDataTables(Interop.IMasterDataTables value)
    {
      this.m_InternalCOMObject = value;
      // Built after the COM object is stored. The helper keeps this wrapper and reads
      // m_InternalCOMObject through it on each lookup.
      this.m_ItemExistsIndexer = new ItemExistsIndexer(this);
    }

    // Properties
    public MasterDataTable this[string Name]
    {
      get
      {
        // get_Item is the accessor form of the COM indexed Item property. It is called once for
        // the null test and again to build the wrapper, so a null result gives null here. Whether
        // an unknown name yields null or an error is up to the COM collection.
        if (this.m_InternalCOMObject.get_Item(Name) == null)
        {
          return null;
        }
        return new MasterDataTable(this.m_InternalCOMObject.get_Item(Name));
      }
    }

    public int Count
    {
      get
      {
        return this.m_InternalCOMObject.Count;
      }
    }

    public ItemExistsIndexer ItemExists
    {
      get
      {
        // Returns the same helper on every read, so callers may keep it and reuse it.
        return this.m_ItemExistsIndexer;
      }
    }

    // Methods
    public System.Collections.IEnumerator GetEnumerator()
    {
      // Wraps the raw COM enumerator. Because this is the non-generic IEnumerable, a foreach with
      // a typed loop variable casts each object item to that type.
      return new MasterDataTablesEnumerator(this.m_InternalCOMObject.GetEnumerator());
    }

    public void Clear()
    {
      // Nothing is cached here, so Count and the indexers show the cleared state on the very next
      // call.
      this.m_InternalCOMObject.Clear();
    }

    public MasterDataTable Create(string Name)
    {
      // The result is held in a local so Create runs once. A null from the COM side becomes null
      // rather than an empty wrapper.
      Interop.IMasterDataTable value = this.m_InternalCOMObject.Create(Name);
      if (value == null)
      {
        return null;
      }
      return new MasterDataTable(value);
    }

    public void Remove(string Name)
    {
      this.m_InternalCOMObject.Remove(Name);
    }

    // Nested Types
    public class ItemExistsIndexer
    {
      // Fields
      private MasterDataTables m_Owner;

      // Methods
      public ItemExistsIndexer(MasterDataTables Owner)
      {
        // Keeps the owning wrapper rather than its COM object, so each lookup reaches the
        // interface through m_Owner at call time.
        this.m_Owner = Owner;
      }

      // Properties
      public bool this[string Name]
      {
        get
        {
          // Returns the COM answer as-is. Callers can test a name here instead of relying on the
          // string indexer returning null.
          return this.m_Owner.m_InternalCOMObject.get_ItemExists(Name);
        }
      }
    }
  }

  #endregion

  #region MatchParameter

  /// <summary>
  /// Wraps one match parameter. The integer thresholds and the two flags pass straight through with
  /// no range checks, so negative distances or percentages above 100 reach the COM side unchanged.
  /// </summary>
  [System.CLSCompliant(true), System.Runtime.InteropServices.ComVisible(false)]
  public class MatchParameter
  {
    // Fields
    internal Interop.IMatchParameter m_InternalCOMObject;

    // Methods
    [CLSCompliant(false)]
    public MatchParameter(Interop.IMatchParameter value)
    {
      // Stored without a null check; every property below dereferences it.
      this.m_InternalCOMObject = value;
    }

    // Properties
    public string Name
    {
      get
      {
        return this.m_InternalCOMObject.Name;
      }
    }

    public string Tag
    {
      get
      {
        return this.m_InternalCOMObject.Tag;
      }
      set
      {
        this.m_InternalCOMObject.Tag = value;
      }
    }

    /// <summary>
    /// MinLocDist and MaxLocDist have independent setters. Nothing here keeps the minimum at or
    /// below the maximum, so the order in which they are assigned makes no difference to this
    /// wrapper.
    /// </summary>
    public int MinLocDist
    {
      get
      {
        return this.m_InternalCOMObject.MinLocDist;
      }
      set
      {
        this.m_InternalCOMObject.MinLocDist = value;
      }
    }

    public int MaxLocDist
    {
      get
      {
        return this.m_InternalCOMObject.MaxLocDist;
      }
      set
      {
        this.m_InternalCOMObject.MaxLocDist = value;
      }
    }

    /// <summary>
    /// Passed as a plain int, with no scaling or clamping in either direction.
    /// </summary>
    public int MaxDistPerCent
    {
      get
      {
        return this.m_InternalCOMObject.MaxDistPerCent;
      }
      set
      {
        this.m_InternalCOMObject.MaxDistPerCent = value;
      }
    }

    public int MaxDist
    {
      get
      {
        return this.m_InternalCOMObject.MaxDist;
      }
      set
      {
        this.m_InternalCOMObject.MaxDist = value;
      }
    }

    /// <summary>
    /// Like the other thresholds, this is read and written directly with no validation.
    /// </summary>
    public int MinNextBestPerCent
    {
      get
      {
        return this.m_InternalCOMObject.MinNextBestPerCent;
      }
      set
      {
        this.m_InternalCOMObject.MinNextBestPerCent = value;
      }
    }

    /// <summary>
    /// NoCase and Completion are simple booleans written straight to the COM object.
    /// </summary>
    public bool NoCase
    {
      get
      {
        return this.m_InternalCOMObject.NoCase;
      }
      set
      {
        this.m_InternalCOMObject.NoCase = value;
      }
    }

    public bool Completion
    {
      get
      {
        return this.m_InternalCOMObject.Completion;
      }
      set
      {
        this.m_InternalCOMObject.Completion = value;
      }
    }

    public EMatchParameterType Type
    {
      get
      {
        // Converts by numeric cast from the interop enum to the add-in enum. A C# enum cast does
        // not validate, so a value with no named member passes through as its number. This only
        // round-trips while both enums share the same numeric values.
        return (Zendelor.AddIn.DCID.EMatchParameterType)this.m_InternalCOMObject.Type;
      }
      set
      {
        // Reverse cast for writing. An add-in value outside the defined members is sent to the COM
        // side as its raw number.
        this.m_InternalCOMObject.Type = (Zendelor.DCID.Interop.EMatchParameterType)value;
      }
    }

    // Methods
    public void Rename(string NewName)
    {
      // Renaming goes through the COM object; Name itself has no setter.
      this.m_InternalCOMObject.Rename(NewName);
    }
  }

  #endregion
  #region MatchParameters

  /// <summary>
  /// Named collection of match parameters, with the same lookup, create, remove and existence-test
  /// pattern as MasterDataTables.
  /// </summary>
  [System.Runtime.InteropServices.ComVisible(false)]
  [System.CLSCompliant(true)]
  public class MatchParameters : System.Collections.IEnumerable
  {
    // Fields
    internal Interop.IMatchParameters m_InternalCOMObject;
    internal ItemExistsIndexer m_ItemExistsIndexer;

    // Methods
    [CLSCompliant(false)]
    public MatchParameters(Interop.IMatchParameters value)
    {
      this.m_InternalCOMObject = value;
      // Creates the ItemExists helper once, after the interface is stored, so it can reach it
      // through this owner.
      this.m_ItemExistsIndexer = new ItemExistsIndexer(this);
    }

    // Properties
    public MatchParameter this[string Name]
    {
      get
      {
        // Two get_Item calls: the first decides between null and a wrapper, the second supplies
        // the interface for the new MatchParameter.
        if (this.m_InternalCOMObject.get_Item(Name) == null)
        {
          return null;
        }
        return new MatchParameter(this.m_InternalCOMObject.get_Item(Name));
      }
    }

    public int Count
    {
      get
      {
        return this.m_InternalCOMObject.Count;
      }
    }

    public ItemExistsIndexer ItemExists
    {
      get
      {
        return this.m_ItemExistsIndexer;
      }
    }

    // Methods
    public System.Collections.IEnumerator GetEnumerator()
    {
      // Each call produces a fresh enumerator over the COM collection, so separate foreach loops
      // do not share position.
      return new MatchParametersEnumerator(this.m_InternalCOMObject.GetEnumerator());
    }

    public void Clear()
    {
      this.m_InternalCOMObject.Clear();
    }

    public MatchParameter Create(string Name)
    {
      // A single Create call; a null result maps to null, otherwise a new wrapper is returned.
      Interop.IMatchParameter value = this.m_InternalCOMObject.Create(Name);
      if (value == null)
      {
        return null;
      }
      return new MatchParameter(value);
    }

    public void Remove(string Name)
    {
      // Removes by name. Count and later lookups reflect the removal because nothing is cached.
      this.m_InternalCOMObject.Remove(Name);
    }

    // Nested Types
    public class ItemExistsIndexer
    {
      // Fields
      private MatchParameters m_Owner;

      // Methods
      public ItemExistsIndexer(MatchParameters Owner)
      {
        // Back-reference to the owning collection, used on every lookup.
        this.m_Owner = Owner;
      }

      // Properties
      public bool this[string Name]
      {
        get
        {
          // Existence test by name, answered by the COM collection.
          return this.m_Owner.m_InternalCOMObject.get_ItemExists(Name);
        }
      }
    }
  }

  #endregion

  #region Page

  /// <summary>
  /// Wraps one page. Besides plain pass-through values, it returns Regions, PageType,
  /// DocumentTemplate and Scripts as new wrappers on each read, Images as a string array and
  /// FingerPrint as a byte array. Named custom graph nodes go through CustomNode[name].
  /// </summary>
  [System.CLSCompliant(true), System.Runtime.InteropServices.ComVisible(false)]
  public class Page
  {
    // Fields
    internal Interop.IPage m_InternalCOMObject;
    /// <summary>
    /// Helper backing CustomNode[name]; created once per Page wrapper.
    /// </summary>
    internal CustomNodeIndexer m_CustomNodeIndexer;

    // Methods
    [CLSCompliant(false)]
    public Page(Interop.IPage value)
    {
      this.m_InternalCOMObject = value;
      // The helper needs the interface already stored, since it reads it through this owner.
      this.m_CustomNodeIndexer = new CustomNodeIndexer(this);
    }

    // Properties
    public string Name
    {
      get
      {
        return this.m_InternalCOMObject.Name;
      }
    }

    public string Tag
    {
      get
      {
        return this.m_InternalCOMObject.Tag;
      }
      set
      {
        this.m_InternalCOMObject.Tag = value;
      }
    }

    public CustomNodeIndexer CustomNode
    {
      get
      {
        return this.m_CustomNodeIndexer;
      }
    }

    public Regions Regions
    {
      get
      {
        // A null Regions interface gives null, so callers can test presence without catching
        // exceptions.
        if (this.m_InternalCOMObject.Regions == null)
        {
          return null;
        }
        return new Regions(this.m_InternalCOMObject.Regions);
      }
    }

    public PageType PageType
    {
      get
      {
        // The page's type is wrapped fresh on each read; null stays null.
        if (this.m_InternalCOMObject.PageType == null)
        {
          return null;
        }
        return new PageType(this.m_InternalCOMObject.PageType);
      }
    }

    public DocumentTemplate DocumentTemplate
    {
      get
      {
        if (this.m_InternalCOMObject.DocumentTemplate == null)
        {
          return null;
        }
        return new DocumentTemplate(this.m_InternalCOMObject.DocumentTemplate);
      }
    }

    public string[] Images
    {
      get
      {
        // Reading passes the raw COM value through Converter.ConvertVariantToStringArray. Writing
        // hands the .NET array straight to the COM property, so the two directions take different
        // paths.
        return Converter.ConvertVariantToStringArray(this.m_InternalCOMObject.Images);
      }
      set
      {
        this.m_InternalCOMObject.Images = value;
      }
    }

    public bool Backpage
    {
      get
      {
        return this.m_InternalCOMObject.Backpage;
      }
      set
      {
        this.m_InternalCOMObject.Backpage = value;
      }
    }

    public double ResolutionX
    {
      get
      {
        // ResolutionX and ResolutionY are independent doubles with no check against zero or
        // negative values.
        return this.m_InternalCOMObject.ResolutionX;
      }
      set
      {
        this.m_InternalCOMObject.ResolutionX = value;
      }
    }

    public double ResolutionY
    {
      get
      {
        return this.m_InternalCOMObject.ResolutionY;
      }
      set
      {
        this.m_InternalCOMObject.ResolutionY = value;
      }
    }

    public Scripts Scripts
    {
      get
      {
        if (this.m_InternalCOMObject.Scripts == null)
        {
          return null;
        }
        // Scripts follows the same null-test-then-wrap pattern as the other child objects.
        return new Scripts(this.m_InternalCOMObject.Scripts);
      }
    }

    public byte[] FingerPrint
    {
      get
      {
        // The value goes through object before the cast to byte[]. A null stays null, and any
        // value that is not a byte array throws InvalidCastException when read.
        return (byte[])(System.Object)this.m_InternalCOMObject.FingerPrint;
      }
      set
      {
        // The array is assigned straight to the COM property with no length check.
        this.m_InternalCOMObject.FingerPrint = value;
      }
    }

    public int Registration
    {
      get
      {
        return this.m_InternalCOMObject.Registration;
      }
      set
      {
        // A plain int passed through unchanged.
        this.m_InternalCOMObject.Registration = value;
      }
    }

    // Methods
    public void Rename(string NewName)
    {
      // The page name is read-only above, so renaming goes only through this call.
      this.m_InternalCOMObject.Rename(NewName);
    }

    // Nested Types
    public class CustomNodeIndexer
    {
      // Fields
      private Page m_Owner;

      // Methods
      public CustomNodeIndexer(Page Owner)
      {
        // Keeps the owning Page so every get and set reaches its current COM object.
        this.m_Owner = Owner;
      }

      // Properties
      public LibDGraph2.DGraph this[string Name]
      {
        get
        {
          // Looks up the custom node by name. A null result gives null; otherwise the code calls
          // get_CustomNode again and wraps the result in a new LibDGraph2.DGraph.
          if (this.m_Owner.m_InternalCOMObject.get_CustomNode(Name) == null)
          {
            return null;
          }
          return new LibDGraph2.DGraph(this.m_Owner.m_InternalCOMObject.get_CustomNode(Name));
        }
        set
        {
          if (value == null)
          {
            // This branch is needed because the else branch reads value.m_InternalCOMObject, which
            // would throw on a null value. Null is passed to set_CustomNode as-is.
            this.m_Owner.m_InternalCOMObject.set_CustomNode(Name, null);
          }
          else
          {
            // Stores the graph's underlying COM object, not the DGraph wrapper. A later read
            // therefore returns a different wrapper instance.
            this.m_Owner.m_InternalCOMObject.set_CustomNode(Name, value.m_InternalCOMObject);
          }
        }
      }
    }
  }

  #endregion
  
  #region Pages

  /// <summary>
  /// Named collection of pages. Creating a page needs the names of a page type and a document
  /// template as well as the page name.
  /// </summary>
  [System.Runtime.InteropServices.ComVisible(false)]
  [System.CLSCompliant(true)]
  public class Pages : System.Collections.IEnumerable
  {
    // Fields
    internal Interop.IPages m_InternalCOMObject;
    internal ItemExistsIndexer m_ItemExistsIndexer;

    // Methods
    [CLSCompliant(false)]
    public Pages(Interop.IPages value)
    {
      this.m_InternalCOMObject = value;
      // Sets up the ItemExists helper after storing the interface.
      this.m_ItemExistsIndexer = new ItemExistsIndexer(this);
    }

    // Properties
    public Page this[string Name]
    {
      get
      {
        // A null from get_Item maps to null; otherwise the second call's result is wrapped in a
        // new Page.
        if (this.m_InternalCOMObject.get_Item(Name) == null)
        {
          return null;
        }
        return new Page(this.m_InternalCOMObject.get_Item(Name));
      }
    }

    public int Count
    {
      get
      {
        return this.m_InternalCOMObject.Count;
      }
    }

    public ItemExistsIndexer ItemExists
    {
      get
      {
        return this.m_ItemExistsIndexer;
      }
    }

    // Methods
    public System.Collections.IEnumerator GetEnumerator()
    {
      // Hands the COM enumerator to PagesEnumerator; iteration yields object items, as with the
      // other collections.
      return new PagesEnumerator(this.m_InternalCOMObject.GetEnumerator());
    }

    public void Clear()
    {
      this.m_InternalCOMObject.Clear();
    }

    public Page Create(string Name, string PageTypeName, string DocTemplateName)
    {
      // The three names go to the COM side unchanged, which resolves the page type and template. A
      // null result gives null.
      Interop.IPage value = this.m_InternalCOMObject.Create(Name, PageTypeName, DocTemplateName);
      if (value == null)
      {
        return null;
      }
      return new Page(value);
    }

    public void Remove(string Name)
    {
      // Removes a page by name; nothing here updates wrappers already handed out.
      this.m_InternalCOMObject.Remove(Name);
    }

    // Nested Types
    public class ItemExistsIndexer
    {
      // Fields
      private Pages m_Owner;

      // Methods
      public ItemExistsIndexer(Pages Owner)
      {
        // Back-reference used for the existence test.
        this.m_Owner = Owner;
      }

      // Properties
      public bool this[string Name]
      {
        get
        {
          // Forwards the name to get_ItemExists and returns its answer.
          return this.m_Owner.m_InternalCOMObject.get_ItemExists(Name);
        }
      }
    }
  }

  #endregion

  #region PageLink

  /// <summary>
  /// Wraps one page link. MinOccurrences and MaxOccurrences are set independently with no ordering
  /// or sign check, and Page returns the linked page as a new Page wrapper.
  /// </summary>
  [System.CLSCompliant(true), System.Runtime.InteropServices.ComVisible(false)]
  public class PageLink
  {
    // Fields
    internal Interop.IPageLink m_InternalCOMObject;

    // Methods
    [CLSCompliant(false)]
    public PageLink(Interop.IPageLink value)
    {
      // Stored without a null check.
      this.m_InternalCOMObject = value;
    }

    // Properties
    public string Tag
    {
      get
      {
        return this.m_InternalCOMObject.Tag;
      }
      set
      {
        this.m_InternalCOMObject.Tag = value;
      }
    }

    public int MinOccurrences
    {
      get
      {
        // The occurrence bounds are plain ints passed through unchanged.
        return this.m_InternalCOMObject.MinOccurrences;
      }
      set
      {
        this.m_InternalCOMObject.MinOccurrences = value;
      }
    }

    public int MaxOccurrences
    {
      get
      {
        return this.m_InternalCOMObject.MaxOccurrences;
      }
      set
      {
        this.m_InternalCOMObject.MaxOccurrences = value;
      }
    }

    public Page Page
    {
      get
      {
        // A null Page interface gives null rather than a Page wrapping null.
        if (this.m_InternalCOMObject.Page == null)
        {
          return null;
        }
        return new Page(this.m_InternalCOMObject.Page);
      }
    }
  }

  #endregion

  #region PageLinks

  /// <summary>
  /// Collection of page links that also carries settings of its own. Index is read-only, and
  /// FollowingPage, Page, AttachmentEnd and PageTypeSet are plain strings here, unlike
  /// PageLink.Page, which returns an object. New entries come from Add rather than Create.
  /// </summary>
  [System.CLSCompliant(true), System.Runtime.InteropServices.ComVisible(false)]
  public class PageLinks : System.Collections.IEnumerable
  {
    // Fields
    internal Interop.IPageLinks m_InternalCOMObject;
    internal ItemExistsIndexer m_ItemExistsIndexer;

    // Methods
    [CLSCompliant(false)]
    public PageLinks(Interop.IPageLinks value)
    {
      this.m_InternalCOMObject = value;
      // Creates the ItemExists helper once after the interface is set.
      this.m_ItemExistsIndexer = new ItemExistsIndexer(this);
    }


    // Properties
    public PageLink this[string Name]
    {
      get
      {
        // Same two-call lookup: null becomes null, otherwise a new PageLink.
        if (this.m_InternalCOMObject.get_Item(Name) == null)
        {
          return null;
        }
        return new PageLink(this.m_InternalCOMObject.get_Item(Name));
      }
    }

    public int Count
    {
      get
      {
        return this.m_InternalCOMObject.Count;
      }
    }

    public ItemExistsIndexer ItemExists
    {
      get
      {
        return this.m_ItemExistsIndexer;
      }
    }

    public int Index
    {
      get
      {
        // Read-only and fetched from the COM object on each access.
        return this.m_InternalCOMObject.Index;
      }
    }

    public string FollowingPage
    {
      get
      {
        return this.m_InternalCOMObject.FollowingPage;
      }
      set
      {
        this.m_InternalCOMObject.FollowingPage = value;
      }
    }

    public string Page
    {
      get
      {
        // A string value, not a Page wrapper; any name given is written without a lookup.
        return this.m_InternalCOMObject.Page;
      }
      set
      {
        this.m_InternalCOMObject.Page = value;
      }
    }

    public string AttachmentEnd
    {
      get
      {
        return this.m_InternalCOMObject.AttachmentEnd;
      }
      set
      {
        this.m_InternalCOMObject.AttachmentEnd = value;
      }
    }

    public int PageCountAttachedPages
    {
      get
      {
        // PageCountAttachedPages and PageCountFollowingPages are ints with no range checks.
        return this.m_InternalCOMObject.PageCountAttachedPages;
      }
      set
      {
        this.m_InternalCOMObject.PageCountAttachedPages = value;
      }
    }

    public EClassificationStrategy ClassificationStrategy
    {
      get
      {
        // Numeric cast from the interop enum to the add-in enum. Values with no named member come
        // through as their number.
        return (Zendelor.AddIn.DCID.EClassificationStrategy)this.m_InternalCOMObject.ClassificationStrategy;
      }
      set
      {
        // Reverse cast; assumes both enums use the same numbers.
        this.m_InternalCOMObject.ClassificationStrategy = (Zendelor.DCID.Interop.EClassificationStrategy)value;
      }
    }

    public int PageCountFollowingPages
    {
      get
      {
        return this.m_InternalCOMObject.PageCountFollowingPages;
      }
      set
      {
        this.m_InternalCOMObject.PageCountFollowingPages = value;
      }
    }

    public string PageTypeSet
    {
      get
      {
        return this.m_InternalCOMObject.PageTypeSet;
      }
      set
      {
        this.m_InternalCOMObject.PageTypeSet = value;
      }
    }

    // Methods
    public System.Collections.IEnumerator GetEnumerator()
    {
      // Wraps the COM enumerator in PageLinksEnumerator.
      return new PageLinksEnumerator(this.m_InternalCOMObject.GetEnumerator());
    }

    public void Clear()
    {
      this.m_InternalCOMObject.Clear();
    }

    public PageLink Add(string Name)
    {
      // Add returns the new link wrapped, or null when the COM side returns null.
      Interop.IPageLink value = this.m_InternalCOMObject.Add(Name);
      if (value == null)
      {
        return null;
      }
      return new PageLink(value);
    }

    public void Remove(string Name)
    {
      // Removes a link by name.
      this.m_InternalCOMObject.Remove(Name);
    }

    // Nested Types
    public class ItemExistsIndexer
    {
      // Fields
      private PageLinks m_Owner;

      // Methods
      public ItemExistsIndexer(PageLinks Owner)
      {
        // Back-reference for the existence test.
        this.m_Owner = Owner;
      }

      // Properties
      public bool this[string Name]
      {
        get
        {
          // Existence test answered by the COM collection.
          return this.m_Owner.m_InternalCOMObject.get_ItemExists(Name);
        }
      }
    }
  }

  #endregion

  #region PageType

  /// <summary>
  /// Wraps one page type. It exposes a Children collection of further page types, a features object
  /// and a decision object. Their kinds are read here as enums and changed only through
  /// ChangeFeaturesType and ChangeDecisionType. Named custom nodes go through CustomNode[name].
  /// </summary>
  [System.Runtime.InteropServices.ComVisible(false)]
  [System.CLSCompliant(true)]
  public class PageType
  {
    // Fields
    internal Interop.IPageType m_InternalCOMObject;
    internal CustomNodeIndexer m_CustomNodeIndexer;

    // Methods
    [CLSCompliant(false)]
    public PageType(Interop.IPageType value)
    {
      this.m_InternalCOMObject = value;
      // Helper created once, after the interface is stored.
      this.m_CustomNodeIndexer = new CustomNodeIndexer(this);
    }

    // Properties
    public string Name
    {
      get
      {
        return this.m_InternalCOMObject.Name;
      }
    }

    public string Tag
    {
      get
      {
        return this.m_InternalCOMObject.Tag;
      }
      set
      {
        this.m_InternalCOMObject.Tag = value;
      }
    }

    public PageTypeCollection Children
    {
      get
      {
        // Child page types come back as a new PageTypeCollection, or null when the COM side has
        // none.
        if (this.m_InternalCOMObject.Children == null)
        {
          return null;
        }
        return new PageTypeCollection(this.m_InternalCOMObject.Children);
      }
    }

    public int ReferenceCount
    {
      get
      {
        // ReferenceCount and IsAssigned are read-only and computed by the COM object.
        return this.m_InternalCOMObject.ReferenceCount;
      }
    }

    public bool IsAssigned
    {
      get
      {
        return this.m_InternalCOMObject.IsAssigned;
      }
    }

    public EFeatureType FeatureType
    {
      get
      {
        // Read-only here; the type changes through ChangeFeaturesType, which casts the enum the
        // other way.
        return (Zendelor.AddIn.DCID.EFeatureType)this.m_InternalCOMObject.FeatureType;
      }
    }

    public Feature Features
    {
      get
      {
        // No null test here: a new Feature wrapper is built around whatever the COM property
        // returns, on every read.
        return new Feature(this.m_InternalCOMObject.Features);
      }
    }

    public EDecisionType DecisionType
    {
      get
      {
        // Read-only; change it through ChangeDecisionType.
        return (Zendelor.AddIn.DCID.EDecisionType)this.m_InternalCOMObject.DecisionType;
      }
    }

    public Decision Decision
    {
      get
      {
        // Like Features, this builds a new Decision wrapper on each read without a null test.
        return new Decision(this.m_InternalCOMObject.Decision);
      }
    }

    public string ImageName
    {
      get
      {
        return this.m_InternalCOMObject.ImageName;
      }
      set
      {
        this.m_InternalCOMObject.ImageName = value;
      }
    }

    public double ResolutionX
    {
      get
      {
        // The resolutions are doubles written without validation.
        return this.m_InternalCOMObject.ResolutionX;
      }
      set
      {
        this.m_InternalCOMObject.ResolutionX = value;
      }
    }

    public double ResolutionY
    {
      get
      {
        return this.m_InternalCOMObject.ResolutionY;
      }
      set
      {
        this.m_InternalCOMObject.ResolutionY = value;
      }
    }

    public bool StandAlone
    {
      get
      {
        return this.m_InternalCOMObject.StandAlone;
      }
      set
      {
        this.m_InternalCOMObject.StandAlone = value;
      }
    }

    public CustomNodeIndexer CustomNode
    {
      get
      {
        return this.m_CustomNodeIndexer;
      }
    }

    // Methods
    public void Rename(string NewName)
    {
      this.m_InternalCOMObject.Rename(NewName);
    }

    public void ChangeFeaturesType(EFeatureType FeatureType)
    {
      // The add-in enum is cast to the interop enum by number before the call.
      this.m_InternalCOMObject.ChangeFeaturesType((Zendelor.DCID.Interop.EFeatureType)FeatureType);
    }

    public void ChangeDecisionType(EDecisionType DecisionType)
    {
      this.m_InternalCOMObject.ChangeDecisionType((Zendelor.DCID.Interop.EDecisionType)DecisionType);
    }

    public void MoveDecision(string sDestPageType)
    {
      // The destination page type is named by string; the COM side resolves it.
      this.m_InternalCOMObject.MoveDecision(sDestPageType);
    }

    // Nested Types
    public class CustomNodeIndexer
    {
      // Fields
      private PageType m_Owner;

      // Methods
      public CustomNodeIndexer(PageType Owner)
      {
        // Keeps the owning PageType for each custom-node access.
        this.m_Owner = Owner;
      }

      // Properties
      public LibDGraph2.DGraph this[string Name]
      {
        get
        {
          // Returns null when the named node is absent; otherwise calls get_CustomNode again and
          // wraps the result in a new DGraph.
          if (this.m_Owner.m_InternalCOMObject.get_CustomNode(Name) == null)
          {
            return null;
          }
          return new LibDGraph2.DGraph(this.m_Owner.m_InternalCOMObject.get_CustomNode(Name));
        }
        set
        {
          if (value == null)
          {
            // A null value is passed straight through, because unwrapping it would throw.
            this.m_Owner.m_InternalCOMObject.set_CustomNode(Name, null);
          }
          else
          {
            // Stores the graph's COM object, not the wrapper.
            this.m_Owner.m_InternalCOMObject.set_CustomNode(Name, value.m_InternalCOMObject);
          }
        }
      }
    }
  }
  #endregion

  #region PageTypeCollection

  /// <summary>
  /// Named collection of page types. It adds a default item read through DefaultItem and set by
  /// name with SetDefaultItem. Add(name) returns nothing, while Create(name, featureType) returns
  /// the new wrapper.
  /// </summary>
  [System.Runtime.InteropServices.ComVisible(false)]
  [System.CLSCompliant(true)]
  public class PageTypeCollection : System.Collections.IEnumerable
  {
    // Fields
    internal Interop.IPageTypeCollection m_InternalCOMObject;
    internal ItemExistsIndexer m_ItemExistsIndexer;

    // Methods
    [CLSCompliant(false)]
    public PageTypeCollection(Interop.IPageTypeCollection value)
    {
      this.m_InternalCOMObject = value;
      // ItemExists helper set up after the interface.
      this.m_ItemExistsIndexer = new ItemExistsIndexer(this);
    }


    // Properties
    public PageType this[string Name]
    {
      get
      {
        // Null from get_Item gives null; otherwise a fresh PageType.
        if (this.m_InternalCOMObject.get_Item(Name) == null)
        {
          return null;
        }
        return new PageType(this.m_InternalCOMObject.get_Item(Name));
      }
    }

    public int Count
    {
      get
      {
        return this.m_InternalCOMObject.Count;
      }
    }

    public ItemExistsIndexer ItemExists
    {
      get
      {
        return this.m_ItemExistsIndexer;
      }
    }

    public PageType DefaultItem
    {
      get
      {
        // A null default item gives null, so callers can test whether one is set.
        if (this.m_InternalCOMObject.DefaultItem == null)
        {
          return null;
        }
        return new PageType(this.m_InternalCOMObject.DefaultItem);
      }
    }

    // Methods
    public System.Collections.IEnumerator GetEnumerator()
    {
      // Enumeration goes through PageTypeCollectionEnumerator over the COM enumerator.
      return new PageTypeCollectionEnumerator(this.m_InternalCOMObject.GetEnumerator());
    }

    public void Clear()
    {
      this.m_InternalCOMObject.Clear();
    }

    public PageType Create(string Name, EFeatureType FeatureType)
    {
      // The feature type is cast to the interop enum; a null result maps to null.
      Interop.IPageType value = this.m_InternalCOMObject.Create(Name, (Zendelor.DCID.Interop.EFeatureType)FeatureType);
      if (value == null)
      {
        return null;
      }
      return new PageType(value);
    }

    public void Remove(string Name)
    {
      this.m_InternalCOMObject.Remove(Name);
    }

    /// <summary>
    /// Unlike Create, this returns nothing, so callers read the item back through the indexer if
    /// they need it.
    /// </summary>
    public void Add(string Name)
    {
      this.m_InternalCOMObject.Add(Name);
    }

    /// <summary>
    /// The default is chosen by name; the COM object decides what an unknown name does.
    /// </summary>
    public void SetDefaultItem(string newVal)
    {
      this.m_InternalCOMObject.SetDefaultItem(newVal);
    }

    // Nested Types
    public class ItemExistsIndexer
    {
      // Fields
      private PageTypeCollection m_Owner;

      // Methods
      public ItemExistsIndexer(PageTypeCollection Owner)
      {
        // Back-reference for the existence test.
        this.m_Owner = Owner;
      }

      // Properties
      public bool this[string Name]
      {
        get
        {
          // Existence test forwarded to the COM collection.
          return this.m_Owner.m_InternalCOMObject.get_ItemExists(Name);
        }
      }
    }
  }

  #endregion

  #region PageTypes

  /// <summary>
  /// Top-level named collection of page types. There is no Clear, and it exposes the decision tree
  /// root, which is read as a wrapper and set by name.
  /// </summary>
  [System.Runtime.InteropServices.ComVisible(false)]
  [System.CLSCompliant(true)]
  public class PageTypes : System.Collections.IEnumerable
  {
    // Fields
    internal Interop.IPageTypes m_InternalCOMObject;
    internal ItemExistsIndexer m_ItemExistsIndexer;

    // Methods
    [CLSCompliant(false)]
    public PageTypes(Interop.IPageTypes value)
    {
      this.m_InternalCOMObject = value;
      // Creates the ItemExists helper once.
      this.m_ItemExistsIndexer = new ItemExistsIndexer(this);
    }
    // Properties
    public PageType this[string Name]
    {
      get
      {
        // A null lookup result gives null; otherwise a new PageType.
        if (this.m_InternalCOMObject.get_Item(Name) == null)
        {
          return null;
        }
        return new PageType(this.m_InternalCOMObject.get_Item(Name));
      }
    }

    public int Count
    {
      get
      {
        return this.m_InternalCOMObject.Count;
      }
    }

    public ItemExistsIndexer ItemExists
    {
      get
      {
        return this.m_ItemExistsIndexer;
      }
    }

    public PageType DecisionTreeRoot
    {
      get
      {
        // Null when no root is set; otherwise a new wrapper on each read.
        if (this.m_InternalCOMObject.DecisionTreeRoot == null)
        {
          return null;
        }
        return new PageType(this.m_InternalCOMObject.DecisionTreeRoot);
      }
    }

    public System.Collections.IEnumerator GetEnumerator()
    {
      // Wraps the COM enumerator in PageTypesEnumerator.
      return new PageTypesEnumerator(this.m_InternalCOMObject.GetEnumerator());
    }

    public PageType Create(string Name, EFeatureType FeatureType)
    {
      // The feature type is cast by number; a null result gives null.
      Interop.IPageType value = this.m_InternalCOMObject.Create(Name, (Zendelor.DCID.Interop.EFeatureType)FeatureType);
      if (value == null)
      {
        return null;
      }
      return new PageType(value);
    }

    public void Remove(string Name)
    {
      this.m_InternalCOMObject.Remove(Name);
    }

    public void SetDecisionTreeRoot(string Name)
    {
      // The root is chosen by name, and DecisionTreeRoot reflects the change on its next read.
      this.m_InternalCOMObject.SetDecisionTreeRoot(Name);
    }

    // Nested Types
    public class ItemExistsIndexer
    {
      // Fields
      private PageTypes m_Owner;

      // Methods
      public ItemExistsIndexer(PageTypes Owner)
      {
        // Back-reference for the existence test.
        this.m_Owner = Owner;
      }

      // Properties
      public bool this[string Name]
      {
        get
        {
          // Forwards the name to get_ItemExists.
          return this.m_Owner.m_InternalCOMObject.get_ItemExists(Name);
        }
      }
    }
  }

  #endregion

  #region PageTypeSet

  /// <summary>
  /// Wraps one page-type set. Unlike the other named objects, Name has a setter and there is no
  /// Rename. Index is read-only, and the member page types are exchanged as a string array of
  /// names.
  /// </summary>
  [System.CLSCompliant(true), System.Runtime.InteropServices.ComVisible(false)]
  public class PageTypeSet
  {
    // Fields
    internal Interop.IPageTypeSet m_InternalCOMObject;
    internal CustomNodeIndexer m_CustomNodeIndexer;

    // Methods
    [CLSCompliant(false)]
    public PageTypeSet(Interop.IPageTypeSet value)
    {
      this.m_InternalCOMObject = value;
      // Helper for CustomNode[name], created after the interface is stored.
      this.m_CustomNodeIndexer = new CustomNodeIndexer(this);
    }

    // Properties
    public string Name
    {
      get
      {
        return this.m_InternalCOMObject.Name;
      }
      set
      {
        // Writes the name directly; there is no separate Rename call for this type.
        this.m_InternalCOMObject.Name = value;
      }
    }

    public string Tag
    {
      get
      {
        return this.m_InternalCOMObject.Tag;
      }
      set
      {
        this.m_InternalCOMObject.Tag = value;
      }
    }

    public int Index
    {
      get
      {
        // Read from the COM object each time, so it shows the current position after a
        // PageTypeSets.Move.
        return this.m_InternalCOMObject.Index;
      }
    }

    public CustomNodeIndexer CustomNode
    {
      get
      {
        return this.m_CustomNodeIndexer;
      }
    }

    public string DisplayName
    {
      get
      {
        return this.m_InternalCOMObject.DisplayName;
      }
      set
      {
        this.m_InternalCOMObject.DisplayName = value;
      }
    }

    public string[] PageTypeNames
    {
      get
      {
        // Reading converts the COM value through Converter.ConvertVariantToStringArray; writing
        // passes the array directly.
        return Converter.ConvertVariantToStringArray(this.m_InternalCOMObject.PageTypeNames);
      }
      set
      {
        this.m_InternalCOMObject.PageTypeNames = value;
      }
    }

    // Nested Types
    public class CustomNodeIndexer
    {
      // Fields
      private PageTypeSet m_Owner;

      // Methods
      public CustomNodeIndexer(PageTypeSet Owner)
      {
        // Keeps the owning set for custom-node access.
        this.m_Owner = Owner;
      }

      // Properties
      public LibDGraph2.DGraph this[string Name]
      {
        get
        {
          // Null when the named node is absent; otherwise calls get_CustomNode again and wraps the
          // result in a new DGraph.
          if (this.m_Owner.m_InternalCOMObject.get_CustomNode(Name) == null)
          {
            return null;
          }
          return new LibDGraph2.DGraph(this.m_Owner.m_InternalCOMObject.get_CustomNode(Name));
        }
        set
        {
          if (value == null)
          {
            // A null value goes straight to set_CustomNode, avoiding a dereference of value.
            this.m_Owner.m_InternalCOMObject.set_CustomNode(Name, null);
          }
          else
          {
            // Passes the graph's COM object, not the DGraph wrapper.
            this.m_Owner.m_InternalCOMObject.set_CustomNode(Name, value.m_InternalCOMObject);
          }
        }
      }
    }
  }

  #endregion

  #region PageTypeSets

  /// <summary>
  /// Positional collection of page-type sets. Items are read, removed and moved by int index rather
  /// than by name, and there is no ItemExists helper.
  /// </summary>
  [System.CLSCompliant(true), System.Runtime.InteropServices.ComVisible(false)]
  public class PageTypeSets : System.Collections.IEnumerable
  {
    // Fields
    internal Interop.IPageTypeSets m_InternalCOMObject;
    // Methods
    [CLSCompliant(false)]
    public PageTypeSets(Interop.IPageTypeSets value)
    {
      // Only the interface is stored; there is no helper to build.
      this.m_InternalCOMObject = value;
    }

    // Properties
    public PageTypeSet this[int Index]
    {
      get
      {
        // The COM indexer is called once for the null test and again for the wrapper. Out-of-range
        // handling is left to the COM collection.
        if (this.m_InternalCOMObject[Index] == null)
        {
          return null;
        }
        return new PageTypeSet(this.m_InternalCOMObject[Index]);
      }
    }

    public int Count
    {
      get
      {
        return this.m_InternalCOMObject.Count;
      }
    }

    // Methods
    public System.Collections.IEnumerator GetEnumerator()
    {
      // Wraps the COM enumerator in PageTypeSetsEnumerator.
      return new PageTypeSetsEnumerator(this.m_InternalCOMObject.GetEnumerator());
    }

    public void Clear()
    {
      this.m_InternalCOMObject.Clear();
    }

    public PageTypeSet Create(string Name, int IndexBefore = -1)
    {
      // When IndexBefore is omitted, -1 is forwarded unchanged. A null result gives null.
      Interop.IPageTypeSet value = this.m_InternalCOMObject.Create(Name, IndexBefore);
      if (value == null)
      {
        return null;
      }
      return new PageTypeSet(value);
    }

    public void Remove(int Index)
    {
      // Removes by position. PageTypeSet wrappers held elsewhere do not track positions, but their
      // Index property rereads the COM value.
      this.m_InternalCOMObject.Remove(Index);
    }

    public void Move(int Index, int NewIndex)
    {
      // Both positions are passed to the COM collection unchecked.
      this.m_InternalCOMObject.Move(Index, NewIndex);
    }
  }

  #endregion

  #region ProcessInfo

  /// <summary>
  /// Wraps one process definition. Its document-splitting flags and fallback-pages flag pass
  /// straight through, PageTypeSet is held as a name string, and named custom nodes go through
  /// CustomNode[name]. Name is read-only and changes through Rename.
  /// </summary>
  [System.CLSCompliant(true), System.Runtime.InteropServices.ComVisible(false)]
  public class ProcessInfo
  {
    // Fields
    internal Interop.IProcessInfo m_InternalCOMObject;
    internal CustomNodeIndexer m_CustomNodeIndexer;

    // Methods
    [CLSCompliant(false)]
    public ProcessInfo(Interop.IProcessInfo value)
    {
      this.m_InternalCOMObject = value;
      // Helper created once, after the interface is stored.
      this.m_CustomNodeIndexer = new CustomNodeIndexer(this);
    }

    // Properties
    public string Name
    {
      get
      {
        return this.m_InternalCOMObject.Name;
      }
    }

    public string Tag
    {
      get
      {
        return this.m_InternalCOMObject.Tag;
      }
      set
      {
        this.m_InternalCOMObject.Tag = value;
      }
    }

    public bool SplitDocAttachments
    {
      get
      {
        // SplitDocAttachments and SplitDocuments are independent flags; nothing here ties one to
        // the other.
        return this.m_InternalCOMObject.SplitDocAttachments;
      }
      set
      {
        this.m_InternalCOMObject.SplitDocAttachments = value;
      }
    }

    public bool SplitDocuments
    {
      get
      {
        return this.m_InternalCOMObject.SplitDocuments;
      }
      set
      {
        this.m_InternalCOMObject.SplitDocuments = value;
      }
    }

    public string PageTypeSet
    {
      get
      {
        // Holds a page-type set name as a string; no lookup or check is done here.
        return this.m_InternalCOMObject.PageTypeSet;
      }
      set
      {
        this.m_InternalCOMObject.PageTypeSet = value;
      }
    }

    public CustomNodeIndexer CustomNode
    {
      get
      {
        return this.m_CustomNodeIndexer;
      }
    }

    public bool UseFallbackPages
    {
      get
      {
        // Boolean passed straight to the COM object.
        return this.m_InternalCOMObject.UseFallbackPages;
      }
      set
      {
        this.m_InternalCOMObject.UseFallbackPages = value;
      }
    }

    // Methods
    public void Rename(string NewName)
    {
      // Renaming goes through the COM object since Name has no setter.
      this.m_InternalCOMObject.Rename(NewName);
    }

    // Nested Types
    public class CustomNodeIndexer
    {
      // Fields
      private ProcessInfo m_Owner;

      // Methods
      public CustomNodeIndexer(ProcessInfo Owner)
      {
        // Back-reference used by each custom-node access.
        this.m_Owner = Owner;
      }

      // Properties
      public LibDGraph2.DGraph this[string Name]
      {
        get
        {
          // Null when the named node is absent; otherwise calls get_CustomNode again and builds a
          // new DGraph wrapper.
          if (this.m_Owner.m_InternalCOMObject.get_CustomNode(Name) == null)
          {
            return null;
          }
          return new LibDGraph2.DGraph(this.m_Owner.m_InternalCOMObject.get_CustomNode(Name));
        }
        set
        {
          if (value == null)
          {
            // A null value is forwarded as null, since the other branch would dereference it.
            this.m_Owner.m_InternalCOMObject.set_CustomNode(Name, null);
          }
          else
          {
            // Stores the graph's underlying COM object; later reads wrap it anew.
            this.m_Owner.m_InternalCOMObject.set_CustomNode(Name, value.m_InternalCOMObject);
          }
        }
      }
    }
  }

  #endregion
}
