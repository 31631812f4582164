/*
 * Wraps the Verify edit view as an enumerable collection of Control objects, indexed by position
 * or by name. The two indexers, ActiveControl, CreateControl and enumeration each turn an engine
 * IControl into a new Control wrapper, and return null when the engine returns null. ItemExists
 * provides a separate name-to-bool lookup. EditViewEnumerator adapts the engine's enumerator so
 * foreach yields Control wrappers. Update, Clear, RemoveControl and SetFocus go straight to the
 * engine.
 */
using System;
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.Verify
{
    [System.CLSCompliant(true), System.Runtime.InteropServices.ComVisible(false)]
    public class EditView : System.Collections.IEnumerable
    {
        internal Zendelor.Verify.Interop.IEditView m_InternalCOMObject;
        /// <summary>
        /// Created once in the constructor and returned by ItemExists on every read, so
        /// ItemExists["name"] does not allocate a new helper per lookup.
        /// </summary>
        internal EditView.ItemExistsIndexer m_ItemExistsIndexer;

        [System.CLSCompliant(false)]
        public EditView(Zendelor.Verify.Interop.IEditView value)
        {
            WrapperList.AddToList(value, "EditView");
            m_InternalCOMObject = value;
            m_ItemExistsIndexer = new EditView.ItemExistsIndexer(this);
        }

        public int Count
        {
            get
            {
                return this.m_InternalCOMObject.Count;
            }
        }

        public EditView.ItemExistsIndexer ItemExists
        {
            get
            {
                return m_ItemExistsIndexer;
            }
        }

        /// <summary>
        /// Provides the syntax ItemExists[name] returning a bool. C# has no named indexed
        /// properties, so the indexer lives on this helper, which calls get_ItemExists on its
        /// owner's engine object.
        /// </summary>
        public class ItemExistsIndexer
        {
            private EditView m_Owner;

            public ItemExistsIndexer(EditView Owner)
            {
                m_Owner = Owner;
            }

            public bool this[string Name]
            {
                get
                {
                    return m_Owner.m_InternalCOMObject.get_ItemExists(Name);
                }
            }
        }

        public Control this[int Index]
        {
            get
            {
                // The engine indexer is evaluated twice, for the null check and for the wrap. Its
                // result is cast to IControl, so an element of another type makes the cast throw
                // InvalidCastException.
                if (this.m_InternalCOMObject[Index] == null)
                    return null;

                return new Control((Zendelor.Verify.Interop.IControl)this.m_InternalCOMObject[Index]);
            }
        }

        public Control this[string Index]
        {
            get
            {
                // Same as the integer indexer but keyed by name; it returns null when the engine
                // returns null for that name.
                if (this.m_InternalCOMObject[Index] == null)
                    return null;

                return new Control((Zendelor.Verify.Interop.IControl)this.m_InternalCOMObject[Index]);
            }
        }

        public Control ActiveControl
        {
            get
            {
                if (m_InternalCOMObject.ActiveControl == null)
                    return null;

                return new Control(m_InternalCOMObject.ActiveControl);
            }
        }

        public void Update()
        {
            this.m_InternalCOMObject.Update();
        }

        public Control CreateControl(Zendelor.AddIn.DRID.Region Region, Zendelor.AddIn.DCore.SuperDoc Document, string DisplayName, int cx, int cy, bool Placement)
        {
            // Null Region or Document arguments are sent to the engine as null instead of being
            // dereferenced. DisplayName, cx, cy and Placement go through unchanged.
            Zendelor.Verify.Interop.IControl iControl = m_InternalCOMObject.CreateControl(Region == null ? null : Region.m_InternalCOMObject, Document == null ? null : Document.m_InternalCOMObject, DisplayName, cx, cy, Placement);

            if (iControl == null)
                return null;

            return new Control(iControl);
        }

        public void RemoveControl(string Name)
        {
            m_InternalCOMObject.RemoveControl(Name);
        }

        public void Clear()
        {
            m_InternalCOMObject.Clear();
        }

        public void SetFocus(Zendelor.AddIn.DRID.Region Region)
        {
            m_InternalCOMObject.SetFocus(Region == null ? null : Region.m_InternalCOMObject);
        }

        public System.Collections.IEnumerator GetEnumerator()
        {
            return new EditViewEnumerator(this.m_InternalCOMObject.GetEnumerator());
        }
    }

    /// <summary>
    /// Adapter whose MoveNext and Reset delegate to the engine enumerator, while Current casts each
    /// element to IControl and wraps it.
    /// </summary>
    public class EditViewEnumerator : System.Collections.IEnumerator
    {
        System.Collections.IEnumerator m_Enumerator;

        public EditViewEnumerator(System.Collections.IEnumerator Enumerator)
        {
            m_Enumerator = Enumerator;
        }

        public object Current
        {
            // Builds a new Control on every read of Current, so reading it twice in one step gives
            // two wrappers, each passing through WrapperList.AddToList.
            get { return new Control((Zendelor.Verify.Interop.IControl)m_Enumerator.Current); }
        }

        public bool MoveNext()
        {
            return m_Enumerator.MoveNext();
        }

        public void Reset()
        {
            m_Enumerator.Reset();
        }
    }
}
