/*
 * Holds rectangles and exposes their left, top, right and bottom edges as double arrays, plus an
 * emptiness array, all indexed like the list. Each array is filled on its first read.
 */
using System.Collections.Generic;
using BRAROZO.X4D.CAT;
using BRAROZO.X4D.CAT.RegularExpressions;
using System.Drawing;

namespace DContextEngine.Finders
{
    public class Rectangles : List<Rectangle>
    {
        double[] _Left;
        double[] _Top;
        double[] _Right;
        double[] _Bottom;
        bool[] _IsEmpty = null;
        /// <summary>
        /// Each array is built once and then returned as the same instance. Rectangles added,
        /// removed or changed later do not show in it, and writes into the array change what later
        /// reads return.
        /// </summary>
        public bool[] IsEmpty
        {
            get
            {
                if (_IsEmpty != null)
                    return _IsEmpty;
                _IsEmpty = new bool[this.Count];
                for (int i = 0; i < this.Count; i++)
                    _IsEmpty[i] = this[i].IsEmpty;
                return _IsEmpty;
            }
        }
        public double[] Left
        {
            get
            {
                if (_Left != null)
                    return _Left;
                _Left = new double[this.Count];
                for (int i = 0; i < this.Count; i++)
                    _Left[i] = this[i].Left;
                return _Left;
            }
        }
        public double[] Right
        {
            get
            {
                if (_Right != null)
                    return _Right;
                _Right = new double[this.Count];
                for (int i = 0; i < this.Count; i++)
                    _Right[i] = this[i].Right;
                return _Right;
            }
        }
        public double[] Top
        {
            get
            {
                if (_Top != null)
                    return _Top;
                _Top = new double[this.Count];
                for (int i = 0; i < this.Count; i++)
                    _Top[i] = this[i].Top;
                return _Top;
            }
        }
        public double[] Bottom
        {
            get
            {
                if (_Bottom != null)
                    return _Bottom;

                _Bottom = new double[this.Count];
                for (int i = 0; i < this.Count; i++)
                    _Bottom[i] = this[i].Bottom;
                return _Bottom;
            }
        }
    }

}
