/*
 * Helpers that turn values into literal text and parse decimal text whatever separator the current
 * culture uses. They also read typed values from IDNode trees, falling back when a node is missing
 * or has another data type.
 */
using System;
using System.Globalization;

using Zendelor.LibDGraph2.Interop;

namespace Zendelor.XClassify.Configurator.SearchFields2.BusinessEntities
{
    [System.Runtime.InteropServices.ComVisible(false)]
    public static class Utils
    {
        /// <summary>
        /// Strings come back in double quotes, booleans as True or False, doubles and floats
        /// rounded to two decimals with a point, and anything else through ToString. A null value
        /// throws NullReferenceException at GetType. Example: 3.14159 formats as "3,14" under a
        /// comma culture and is returned as "3.14".
        /// </summary>
        public static string GetValueString(object value)
        {
            string res = string.Empty;
            if (value.GetType() == typeof(string)) {
                res = "\"" + value.ToString() + "\"";
            } else if (value.GetType() == typeof(bool)) {
                res = ((bool)value) ? "True" : "False";
            } else if (value.GetType() == typeof(Double) || value.GetType() == typeof(float)) {
                string s1 = string.Format("{0:0.00}", Convert.ToDouble(value));
                // Runtime dependend?
                string comma = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator;
                if (comma == ",") {
                    res = s1.Replace(",", ".");
                } else {
                    res = s1;
                }
            } else {
                res = value.ToString();
            }
            return res;
        }

        /// <summary>
        /// Under a comma culture, points are turned into commas before parsing with the current
        /// culture, so "1.5" and "1,5" both yield 1.5. Unparsable text yields 0.0, because the
        /// result of TryParse is ignored.
        /// </summary>
        public static double StringToDouble(string val)
        {
            double dres = 0.0;
            var comma = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator;
            if (comma == ",") {
                val = val.Replace(".", ",");
            }
            Double.TryParse(val, NumberStyles.Float | NumberStyles.AllowThousands, null, out dres);

            return dres;
        }

        /// <summary>
        /// Returns the node's value only when the node exists and is tagged EDT_BOOL; a missing
        /// path or any other type gives defaultValue. The int, double and string readers follow the
        /// same rule with their own type tags.
        /// </summary>
        public static bool GetDNodeBoolean(IDNode dn, string path, bool defaultValue)
        {
            var n = dn.GetDescendant(path);
            if (n != null && n.DataTypeEnum == EDatatypes.EDT_BOOL) {
                return n.GetValueBool();
            }
            return defaultValue;
        }

        public static int GetDNodeInt(IDNode dn, string path, int defaultValue)
        {
            var n = dn.GetDescendant(path);
            if (n != null && n.DataTypeEnum == EDatatypes.EDT_LONG) {
                return (int)n.GetValueInt();
            }
            return defaultValue;
        }

        public static double GetDNodeDouble(IDNode dn, string path, double defaultValue)
        {
            var n = dn.GetDescendant(path);
            if (n != null && n.DataTypeEnum == EDatatypes.EDT_DBL) {
                return n.GetValueDouble();
            }
            return defaultValue;
        }

        /// <summary>
        /// Unlike the overload above, this one leaves outValue unchanged and returns false when the
        /// node is missing or not EDT_DBL.
        /// </summary>
        public static bool GetDNodeDouble(IDNode dn, string path, ref double outValue)
        {
            var n = dn.GetDescendant(path);
            if (n != null && n.DataTypeEnum == EDatatypes.EDT_DBL) {
                outValue = n.GetValueDouble();
                return true;
            }
            return false;
        }

        /// <summary>
        /// Returns an empty string, not null, when the node is missing or is not a string.
        /// </summary>
        public static string GetDNodeString(IDNode dn, string path)
        {
            var n = dn.GetDescendant(path);
            if (n != null && n.DataTypeEnum == EDatatypes.EDT_STRING) {
                return n.GetValueString();
            }
            return string.Empty;
        }
    }
}
