/*
 * Holds one classification match decoded from a delimited string: a class name, a confidence and
 * an engine name, exposed through read-only properties.
 */
using System;

namespace Zendelor.AddIn.XClassify
{
    using System;
    using System.Runtime.InteropServices;

    [CLSCompliant(true)]
    [ComVisible(false)]
    public class MatchItem
    {
        private String _ClassName;
        private Double _Confidence;
        private String _EngineName;

        /// <summary>
        /// Initializes a new instance of the <see cref="MatchItem"/> class.
        /// </summary>
        /// <param name="input">The input.</param>
        [CLSCompliant(false)]
        internal MatchItem(string input)
        {
            // StringSplitOptions.None keeps empty parts, so "Letter#@!!@#0.9#@!!@#" gives three
            // parts with an empty engine name. Any other part count leaves the fields at null, 0
            // and null.
            string[] temp = input.Split(mMatchItemDelimiter, StringSplitOptions.None);
            if (temp.Length == 3)
            {
                _ClassName = temp[0];
                _Confidence = Convert.ToDouble(temp[1]);
                _EngineName = temp[2];
            }
        }

        public string ClassName { get { return _ClassName; } }

        public double Confidence { get { return _Confidence; } }

        public string EngineName { get { return _EngineName; } }

        private static string[] mMatchItemDelimiter = new string[] { "#@!!@#" };
    }
}
