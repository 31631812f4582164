/*
 * Groups the constraints of one document definition. No class interface is generated, so COM
 * clients reach it through IConstraintInfoCollection. GetConstraints hands out a fresh object
 * array, and ToString nests each constraint's own text.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace BRAROZO.X4D.DCore.Extensions.SearchField2
{
    [Guid("92E234DD-7B6A-4037-BCBD-355541959255")]
    [ClassInterface(ClassInterfaceType.None)]
    public class ConstraintInfoCollection : IConstraintInfoCollection
    {
        public string DdName;

        internal List<ConstraintInfo> Constraints = new List<ConstraintInfo>();
        /// <summary>
        /// Internal, so only code in this assembly creates collections.
        /// </summary>
        internal ConstraintInfoCollection(string ddName)
        {
            DdName = ddName;
        }

        /// <summary>
        /// Example: DdName "Invoice" with constraints "C1 [ A]" and "C2 [ B]" gives "Invoice: { {C1
        /// [ A]} {C2 [ B]}}". An empty name falls back to the default object text.
        /// </summary>
        public override string ToString()
        {
            if (!String.IsNullOrEmpty(DdName))
            {
                string s = "";
                foreach (ConstraintInfo ci in Constraints)
                {
                    s += " {" + ci.ToString() + "}";
                }
                return DdName + ": {" + s + "}";
            }
            return base.ToString();
        }

        #region Interface
        public string DocName
        {
            get { return this.DdName; }
        }

        /// <summary>
        /// Returns a new array on each call, so later changes to Constraints don't show up in an
        /// array already handed out.
        /// </summary>
        public object[] GetConstraints()
        {
            return Array.ConvertAll(Constraints.ToArray(), delegate(ConstraintInfo x) { return x as object; });
        }
        #endregion
    }
}
