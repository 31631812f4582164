/*
 * Defines small result types for finders. One is a key/value pair of text items that stands in as
 * its value item, another wraps a string array with typed conversions, and a string pair and a
 * dictionary of pair lists keyed by name complete the set.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace DContextEngine.Finders

{
    /// <summary>
    /// Every IRecoItem member forwards to the value item, including the Line setter, while the key
    /// is only stored. Both start as null, so forwarded members throw until value is set.
    /// </summary>
    internal class KeyValueItem : IKeyValueItem, IRecoItem
    {
        IRecoItem _Key;
        IRecoItem _Value;

        public IRecoItem key { get { return _Key; } set { _Key = value; } }
        public IRecoItem value { get { return _Value; } set { _Value = value; } }
        public @field AsFieldClone()
        {
            return this.value.AsFieldClone();
        }

        public int Bottom
        {
            get { return this.value.Bottom; }
        }

        public System.Drawing.Rectangle BoundingBox
        {
            get { return this.value.BoundingBox; }
        }

        /// <summary>
        /// Clones only the value item, so the copy is not a KeyValueItem and carries no key.
        /// </summary>
        public IRecoItem Clone()
        {
            return this.value.Clone();
        }

        public string DBValue
        {
            get { return this.value.DBValue; }
        }

        public bool EqualInReco(IRecoItem ToCompare)
        { return this.value.EqualInReco(ToCompare); }

        public int Index
        {
            get { return this.value.Index; }
        }

        public bool IsSegmentEnd
        {
            get { return this.value.IsSegmentEnd; }

        }

        public bool IsSegmentStart
        {
            get { return this.value.IsSegmentStart; }
        }

        public int Left
        {
            get { return this.value.Left; }
        }

        public int Line
        {
            get { return this.value.Line; }
            set { this.value.Line = value; }
        }

        public double MatchQuality
        {
            get { return this.value.MatchQuality; }
        }

        public int Page
        {
            get { return this.value.Page; }
        }

        public string RecoValue
        {
            get { return this.value.RecoValue; }
        }

        public int Right
        {
            get { return this.value.Right; }
        }

        public int Row
        {
            get { return this.value.Row; }
        }

        public int Top
        {
            get { return this.value.Top; }
        }

        public System.Collections.Generic.HashSet<string> Users
        {
            get { return this.value.Users; }
        }

        public string Value
        {
            get { return this.value.Value; }
        }
    }

    [ComVisible(false)]
    public class ArrayResult
    {
        private string[] LocalResult;
        /// <summary>
        /// Returns the wrapped array itself, not a copy.
        /// </summary>
        public string[] AsString { get { return LocalResult; } }

        /// <summary>
        /// Builds a new array on each access and parses every string with the invariant culture, so
        /// "1.5" is 1.5 whatever the machine settings. Text that is not a number throws a
        /// FormatException.
        /// </summary>
        public double[] AsAmount
        {
            get
            {
                double[] Result = new double[LocalResult.GetUpperBound(0) + 1];
                for (int i = 0; i <= LocalResult.GetUpperBound(0); i++)
                    Result[i] = Convert.ToDouble(LocalResult[i], System.Globalization.CultureInfo.InvariantCulture);
                return Result;
            }
        }
        public double[] AsNumber { get { return AsAmount; } }
        /// <summary>
        /// Unlike amounts, dates are parsed with the current culture.
        /// </summary>
        public DateTime[] AsDate
        {
            get
            {
                DateTime[] Result = new DateTime[LocalResult.GetUpperBound(0) + 1];
                for (int i = 0; i <= LocalResult.GetUpperBound(0); i++)
                    Result[i] = Convert.ToDateTime(LocalResult[i]);
                return Result;
            }
        }
        /// <summary>
        /// Keeps the given array as it is; a null array makes the conversions throw when they call
        /// GetUpperBound.
        /// </summary>
        public ArrayResult(string[] Result)
        {
            LocalResult = Result;
        }

    }

    [ComVisible(false)]
    public class Pair
    {
        public string Value;
        public string Key;
    }

    /// <summary>
    /// Maps a name to a list of key/value pairs and adds no members of its own.
    /// </summary>
    [ComVisible(false)]
    [ClassInterface(ClassInterfaceType.None)]
    public class ConstraintList : Dictionary<string, List<Pair>>
    {
    }
}
