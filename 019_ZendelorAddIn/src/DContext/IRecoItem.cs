using System.Drawing;

namespace Zendelor.AddIn.DContext
{
    /// <summary>
    /// One recognised token with its position, page, and raw and formatted values.
    /// </summary>
    public interface IRecoItem
    {

        /// <summary>
        /// Clone item not using pointer values but creating identical object.
        /// </summary>
        /// <returns>A copy of the item as the object though the function does return an object only</returns>
        IRecoItem Clone();

        /// <summary>
        /// Column number within group of fixed fields
        /// </summary>
        int Index
        {
            // Column within a group of fixed fields; used together with Row.
            get;
        }

        /// <summary>
        /// True if this item contains need outcome of fixed field that is part of a string value
        /// </summary>
        bool IsSegmentEnd
        {
            // Set on the item that ends a fixed field split across a string value.
            get;
        }

        /// <summary>
        /// True if this item contains start of fixed field that is part of a string value
        /// </summary>
        bool IsSegmentStart
        {
            // Set on the item that starts a fixed field split across a string value.
            get;
        }

        /// <summary>
        /// Line number or -1 for none
        /// </summary>
        int Line
        {
            // A value of -1 means the item belongs to no line.
            get;
            // Line is the only settable member, so callers can regroup items into lines.
            set;
        }

        /// <summary>
        /// Quality of match of the token to the character model (1 .. 0)
        /// </summary>
        double MatchQuality
        {
            // Ranges from 1 for a perfect match down to 0.
            get;
        }

        /// <summary>
        /// Gets Page number
        /// </summary>
        int Page
        {
            get;
        }

        /// <summary>
        /// Value getter/setter value as displayed by scan engine as determined during recognition
        /// </summary>
        string RecoValue
        {
            // Text exactly as recognised, before any formatting.
            get;
        }

        /// <summary>
        /// Row number within group of fixed fields
        /// </summary>
        int Row
        {
            get;
        }

        /// <summary>
        /// Bounding box getter
        /// </summary>
        Rectangle BoundingBox
        {
            // Edges are also exposed one by one through Left, Top, Right and Bottom.
            get;
        }

        /// <summary>
        /// Bottom getter
        /// </summary>
        int Bottom
        {
            get;
        }

        /// <summary>
        /// Left getter
        /// </summary>
        int Left
        {
            get;
        }

        /// <summary>
        /// Right getter
        /// </summary>
        int Right
        {
            get;
        }

        /// <summary>
        /// Top getter
        /// </summary>
        int Top
        {
            get;
        }

        /// <summary>
        /// Value getter/setter value to be used as input to database operations etc
        /// </summary>
        string Value
        {
            // Value and DBValue are both read-only despite the getter/setter wording.
            get;
        }

        /// <summary>
        /// Value getter/setter value to be used as input to database operations etc
        /// </summary>
        string DBValue
        {
            get;
        }
    }
}
