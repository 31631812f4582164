/*
 * Wraps the engine's sheet collection, table, value and value collection objects so add-in code
 * can use them through plain .NET types. Each wrapper keeps the engine object given to its
 * constructor and forwards every member call to it. Engine sub-objects are wrapped afresh on each
 * read, and a null engine result becomes null instead of an empty wrapper. Methods that take
 * another wrapper unwrap it to its engine object and pass null for a null argument. Enum arguments
 * and results are cast by number between wrapper and engine types, so their numeric values have to
 * match.
 */
using System;
using DInterop = Zendelor.DRID.Interop;
using IntPtr = System.IntPtr;
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DRID
  {
    [System.Runtime.InteropServices.ComVisible(false)]
    [CLSCompliant(true)]
    public partial class Sheets : System.Collections.IEnumerable
    {
      /// <summary>
      /// Engine collection that every member of this wrapper forwards to; it is set once in the
      /// constructor and not checked for null.
      /// </summary>
      internal DInterop.ISheets m_InternalCOMObject;

      [CLSCompliant(false)]
      public Sheets(DInterop.ISheets value)
      {
        m_InternalCOMObject = value;
      }

      public Sheet this[System.Int32 Index]
      {
        get {
          // The engine item is fetched twice, once for the null test and again to wrap it, and
          // each read builds a new Sheet wrapper.
          if (
            m_InternalCOMObject[Index] == null)
            return null;
          return new Sheet(m_InternalCOMObject[Index]);
        }
      }

      public System.Int32 Count
      {
        get {
          return m_InternalCOMObject.Count;
        }
      }

      public new System.Collections.IEnumerator GetEnumerator()
      {
        // The engine enumerator is wrapped so that enumeration yields the engine's items through
        // SheetsEnumerator.
        return new SheetsEnumerator(m_InternalCOMObject.GetEnumerator());
      }

      public void Clear()
      {
        m_InternalCOMObject.Clear();
      }

      public Sheet Create(System.Int32 IndexBefore = -1)
      {
        // IndexBefore is passed to the engine unchanged, so the meaning of the default -1 is
        // decided by the engine.
        DInterop.ISheet created = m_InternalCOMObject.Create(IndexBefore);
        if (
          created == null)
          return null;
        return new Sheet(created);
      }

      public void Remove(System.Int32 Index)
      {
        m_InternalCOMObject.Remove(Index);
      }

      public void Move(System.Int32 Index, System.Int32 NewIndex)
      {
        m_InternalCOMObject.Move(Index, NewIndex);
      }

    }
  }
namespace Zendelor.AddIn.DRID
  {
    [System.Runtime.InteropServices.ComVisible(false)]
    [CLSCompliant(true)]
    public partial class Table : Zendelor.AddIn.DRID.Region
    {
      /// <summary>
      /// Second, more specific reference to the same engine object given to the base constructor,
      /// used for the table-only members below.
      /// </summary>
      internal new DInterop.ITable m_InternalDerivedCOMObject;

      [CLSCompliant(false)]
      public Table(DInterop.ITable value)
        : base(value)
      {
        m_InternalDerivedCOMObject = value;
      }

      public Zendelor.AddIn.DRID.Region ToRegion()
      {
        try
          {
            // The new Region is built from the inherited engine field, so it shares the engine
            // object with this table.
            return new Zendelor.AddIn.DRID.Region(
              m_InternalCOMObject);
          }
        catch (System.InvalidCastException ex) {
          // An InvalidCastException raised while building the Region is rethrown as a plain
          // Exception with this fixed message.
          throw new System.Exception(
            "Can't cast Table to DRID.Region");
        }
      }

      public System.Int32 RowIndex
      {
        get {
          return m_InternalDerivedCOMObject.RowIndex;
        }
      }
      
      public Columns Columns
      {
        get {
          if (
            m_InternalDerivedCOMObject.Columns == null)
            return null;
          return new Columns(m_InternalDerivedCOMObject.Columns);
        }
      }

      public Rows Rows
      {
        get {
          if (
            m_InternalDerivedCOMObject.Rows == null)
            return null;
          return new Rows(m_InternalDerivedCOMObject.Rows);
        }
      }

      
      
      public void AssignLayout(Table Table)
      {
        // Only the engine object inside the other table is sent to the engine, and a null table is
        // sent as null.
        m_InternalDerivedCOMObject.AssignLayout((Table == null)? null: Table.m_InternalDerivedCOMObject);
      }
      public System.Int32 Assign(Table Table)
      {
        return m_InternalDerivedCOMObject.Assign((Table == null)? null: Table.m_InternalDerivedCOMObject);
      }
      
      public void ResetShadowStates(System.Int32 Cookie)
      {
        m_InternalDerivedCOMObject.ResetShadowStates(Cookie);
      }

      public void SetStates(EState NewState)
      {
        // The cast keeps the numeric value, so each EState member must have the same number as its
        // engine counterpart.
        m_InternalDerivedCOMObject.SetStates((DInterop.EState )(NewState));
      }

      public System.Int32 AssignEx(Zendelor.AddIn.DRID.Table Table)
      {
        return m_InternalDerivedCOMObject.AssignEx((Table == null)? null: Table.m_InternalDerivedCOMObject);
      }
    }
  }
namespace Zendelor.AddIn.DRID
  {
    [System.Runtime.InteropServices.ComVisible(false)]
    [CLSCompliant(true)]
    public partial class Value
    {
      internal DInterop.IValue m_InternalCOMObject;

      [CLSCompliant(false)]
      public Value(DInterop.IValue value)
      {
        m_InternalCOMObject = value;
      }

      public System.Int32 Index
      {
        get {
          return m_InternalCOMObject.Index;
        }
      }

      public System.String Text
      {
        get {
          return m_InternalCOMObject.Text;
        }
        set {
          m_InternalCOMObject.Text = value;
        }
      }
      
      public Rect BoundingBox
      {
        get {
          // The engine rectangle is read once for the test and once more for wrapping, so every
          // read returns a new Rect.
          if (
            m_InternalCOMObject.BoundingBox == null)
            return null;
          return new Rect(m_InternalCOMObject.BoundingBox);
        }
      }
      
      public System.Int32 SheetIndex
      {
        get {
          return m_InternalCOMObject.SheetIndex;
        }
        set {
          m_InternalCOMObject.SheetIndex = value;
        }
      }
      
      public ESheetSide SheetSide
      {
        get {
          // The engine keeps the side as a plain Int32, and casting an integer to an enum never
          // throws, so a number with no named member is returned as it is.
          return (ESheetSide)m_InternalCOMObject.SheetSide;
        }
        set {
          // Only the enum's number is stored, for example a member whose value is 1 is written as
          // 1.
          m_InternalCOMObject.SheetSide = (System.Int32)(value);
        }
      }

      
      
      public void Assign(Value pVal)
      {
        m_InternalCOMObject.Assign((pVal == null)? null: pVal.m_InternalCOMObject);
      }
      public void Clear()
      {
        m_InternalCOMObject.Clear();
      }
      
      public void SetSheetRef(System.Int32 SheetIndex, ESheetSide SheetSide)
      {
        // Here the side is cast to the engine enum type instead of to Int32, as the property
        // setter does, and the numeric value is kept the same.
        m_InternalCOMObject.SetSheetRef(SheetIndex, (DInterop.ESheetSide )(SheetSide));
      }

      public void AssignEx(Zendelor.AddIn.DRID.Value Field)
      {
        m_InternalCOMObject.AssignEx((Field == null)? null: Field.m_InternalCOMObject);
      }
    }
  }
namespace Zendelor.AddIn.DRID
  {
    [System.Runtime.InteropServices.ComVisible(false)]
    [CLSCompliant(true)]
    public partial class Values : System.Collections.IEnumerable
    {
      internal DInterop.IValues m_InternalCOMObject;

      [CLSCompliant(false)]
      public Values(DInterop.IValues value)
      {
        m_InternalCOMObject = value;
      }

      public Value this[System.Int32 Index]
      {
        get {
          // As with Sheets, the engine item is read twice and a new Value wrapper is built on
          // every access.
          if (
            m_InternalCOMObject[Index] == null)
            return null;
          return new Value(m_InternalCOMObject[Index]);
        }
      }

      public System.Int32 Count
      {
        get {
          return m_InternalCOMObject.Count;
        }
      }

      public new System.Collections.IEnumerator GetEnumerator()
      {
        // Enumeration goes through ValuesEnumerator over the engine enumerator, just as Sheets
        // does with SheetsEnumerator.
        return new ValuesEnumerator(m_InternalCOMObject.GetEnumerator());
      }

      public void Clear()
      {
        m_InternalCOMObject.Clear();
      }

      public Value Create(System.Int32 IndexBefore = -1)
      {
        // As in Sheets.Create, IndexBefore is forwarded without checks and a null engine result
        // gives null.
        DInterop.IValue created = m_InternalCOMObject.Create(IndexBefore);
        if (
          created == null)
          return null;
        return new Value(created);
      }

      public void Remove(System.Int32 Index)
      {
        m_InternalCOMObject.Remove(Index);
      }

      public void Move(System.Int32 Index, System.Int32 NewIndex)
      {
        m_InternalCOMObject.Move(Index, NewIndex);
      }

    }
  }
