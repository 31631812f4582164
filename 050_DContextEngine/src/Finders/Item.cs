/*
 * Declares the contracts for recognised items and the rules over them. IRecoItem gives a page,
 * four edge coordinates and a bounding box, line, index and row positions, a match quality and
 * three string values, plus cloning, conversion to a field and comparison with another item.
 * IRecoItemWithExtras extends it with page renumbering, a writable match quality and a character
 * size. IKeyValueItem is itself an item that also exposes a key item and a value item. ItemType
 * fixes each member's integer explicitly from 0 to 11.
 */
using Zendelor.DCat.Interop;
using Zendelor.DRecoResult.Interop;
using Zendelor.DRID.Interop;
using Zendelor.LibDGraph2.Interop;
using BRAROZO.X4D.CAT;
using RectIFloatStruct = Zendelor.DRID.Interop.RIFloat;
using IRecoItemArray = Zendelor.DRecoResult.Interop.Items;
using TPictureQuality = System.Double;
using static System.FormattableString;
using LineIterator = System.Collections.Generic.IEnumerator<Zendelor.DRecoResult.Interop.Line>;
using LineIndex = DContextEngine.LineIndex;
using ZendelorStringEnumerator = Zendelor.DRecoResult.Interop._Strings.IEnumerator;
using PrefixedConfigurations = System.Collections.Generic.Dictionary<string, System.Collections.Generic.HashSet<string>>;
using ZendelorBoolIterator = System.Collections.Generic.IEnumerator<System.Boolean>;
using SuperDoc = Zendelor.DCore.Interop.SuperDoc;
using ERegionType = Zendelor.DCID.Interop.ERegionType;

using System;
using System.Web;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using DSpine = Zendelor.DRecoResult.Interop.Line;

namespace DContextEngine.Finders
{
    public interface IRule
    {
        /// <summary>
        /// Receives parallel arrays of field values and their Rectangle boxes and reduces them to
        /// one bool.
        /// </summary>
        bool EvalRule(object[] fields, Rectangle[] Boxes);
    }
    internal enum ItemType
    {
        Street = 0,
        POBox = 1,
        Company = 2,
        Title = 3,
        ForeName = 4,
        LastName = 5,
        IBAN = 6,
        BankCode = 7,
        BankAccount = 8,
        VATID = 9,
        TaxID = 10,
        Amount = 11
    }
    public interface IRecoItem
    {
        IRecoItem Clone();

        int Page
        {
            get;
        }

        int Top
        {
            get;
        }

        int Left
        {
            get;
        }

        int Bottom
        {
            get;
        }

        int Right
        {
            get;
        }

        /// <summary>
        /// The only settable member of IRecoItem; every other property is read-only.
        /// </summary>
        int Line
        {
            get;
            set;
        }

        int Index
        {
            get;
        }

        int Row
        {
            get;
        }

        /// <summary>
        /// Declared separately from Top, Left, Bottom and Right; the interface does not tie the two
        /// views together.
        /// </summary>
        Rectangle BoundingBox
        {
            get;
        }

        double MatchQuality
        {
            get;
        }

        string Value
        {
            get;
        }

        string RecoValue
        {
            get;
        }

        string DBValue
        {
            get;
        }

        /// <summary>
        /// The @ prefix lets the type named field be used as an identifier.
        /// </summary>
        @field AsFieldClone();

        bool IsSegmentStart
        {
            get;
        }

        bool IsSegmentEnd
        {
            get;
        }

        HashSet<string> Users
        {
            get;
        }

        bool EqualInReco(IRecoItem ToCompare);
    }

    internal interface IRecoItemWithExtras : IRecoItem
    {
        void SetPageNo(int NewNumber);
        /// <summary>
        /// Hides IRecoItem.MatchQuality by adding a setter; one public get/set property on a class
        /// satisfies both declarations.
        /// </summary>
        double MatchQuality
        {
            get; set;
        }

        int CharSize
        {
            get;
        }
    }
    /// <summary>
    /// Both key and value are IRecoItem, so either can be cloned or compared like any other item.
    /// </summary>
    public interface IKeyValueItem : IRecoItem
    {
        IRecoItem key
        {
            get;
        }

        IRecoItem value
        {
            get;
        }
    }
}
