/*
 * Holds one named constraint with its priority and its ordered field list, and exposes them
 * through IConstraintInfo as plain values and as an object array. ToString gives a compact text
 * form for logs.
 */
using System;
using System.Collections.Generic;

using Zendelor.DCore.Interop;

namespace BRAROZO.X4D.DCore.Extensions.SearchField2
{
    internal class ConstraintInfo : IConstraintInfo
    {
        /// <summary>
        /// Defaults to the mapping constraint type unless a caller assigns another.
        /// </summary>
        internal EConstraintType Type = EConstraintType.eConType_Mapping;
        internal string CtName;
        internal List<FieldInfo> Fields = new List<FieldInfo>();
        internal int CtPriority;

        /// <summary>
        /// Example: CtName "C1" with fields A and B gives "C1 [ A B]", each field name preceded by
        /// a space. A null or empty name gives "empty".
        /// </summary>
        public override string ToString()
        {
            if (!String.IsNullOrEmpty(CtName))
            {
                string s = "";
                foreach (FieldInfo fi in Fields)
                {
                    s += " " + fi.ToString();
                }
                return CtName + " [" + s + "]";
            }
            return "empty";
        }

        #region Interface
        public EConstraintType ConstraintType
        {
            get { return this.Type; }
        }

        public string Name
        {
            get { return this.CtName; }
        }

        public int Priority
        {
            get { return this.CtPriority; }
        }

        public object[] GetFields()
        {
            // The list's array is viewed as IFieldInfo[], which FieldInfo implements, and copied
            // into a new object[] on every call.
            return Array.ConvertAll<IFieldInfo, object>((IFieldInfo[])Fields.ToArray(), delegate(IFieldInfo x) { return x; });
        }
        #endregion

    }
}
