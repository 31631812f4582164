/*
 * Maps names to the VerifyField values of one table row and keeps the row it was built from.
 */
using System;
using System.Collections.Generic;
using Zendelor.DRID.Interop;

namespace BRAROZO.X4D.WebVerify.Core.Data
{
    public class VerifyRow : Dictionary<String, VerifyField>
    {
        public VerifyRow(IRow rowRID)
        {
            Region = rowRID;
        }

        public IRow Region { get; private set; }
    }
}
