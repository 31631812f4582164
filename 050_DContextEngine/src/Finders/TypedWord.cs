/*
 * Words carrying an item type, and key/value pairs of them. TypedItem adds a type and a left
 * marker; TypedPair holds two such items and copies assigned values into them instead of replacing
 * them.
 */
using Zendelor.DRecoResult.Interop;
using Zendelor.DRID.Interop;
using System;
using System.Runtime.InteropServices;
using Zendelor.DCat.Interop;

namespace DContextEngine.Finders
{
    #region Typed Variables

    [ComVisible(false)]
    public class TypedItem : WordItem
    {
        private ItemType _Type;
        internal ItemType Type {
            get { return _Type; }
        }

        /// <summary>
        /// Until LeftMarker is assigned, reads return Box.Left, so the marker follows later changes
        /// to the box.
        /// </summary>
        private int _LeftMarker = 0;
        private bool LeftIsSet = false;

        internal TypedItem(ItemType SetType, int LineNumber, int PageNumber)
            : base(LineNumber, PageNumber)
        {
            _Type = SetType;
        }

        /// <summary>
        /// Copies box, index and text from Sample; this item's type and left marker stay unchanged.
        /// </summary>
        internal void Assign(WordItem Sample)
        {
            Box.Assign(Sample.Box);
            Index = Sample.Index;
            Text = Sample.Text;
        }

        internal int LeftMarker {
            get {
                if (LeftIsSet) return _LeftMarker;
                else return Box.Left;
            }
            set {
                _LeftMarker = value;
                LeftIsSet = true;
            }
        }
    }

    internal class TypedPair
    {
        private TypedItem _KeyItem;
        private TypedItem _ValueItem;

        internal TypedItem KeyItem
        {
            get { return _KeyItem; }
            // Null is ignored; any other value is copied into the existing item, keeping its type.
            set
            {
                if (value == null) return;
                _KeyItem.Assign(value);
            }
        }
        internal TypedItem ValueItem
        {
            get { return _ValueItem; }
            set
            {
                if (value == null) return;
                _ValueItem.Assign(value);
            }
        }

        internal TypedPair(ItemType KeyType, ItemType ValueType, int LineNumberKey, int LineNumberVal, int PageNumber)
        {
            _KeyItem = new TypedItem(KeyType, LineNumberKey, PageNumber);
            _ValueItem = new TypedItem(ValueType, LineNumberVal, PageNumber);
        }

        /// <summary>
        /// Stores the given items themselves, so later assignments through KeyItem or ValueItem
        /// change those objects.
        /// </summary>
        internal TypedPair(TypedItem KeyItem, TypedItem ValueItem)
        {
            _KeyItem = KeyItem;
            _ValueItem = ValueItem;
        }
    }

    #endregion
}
