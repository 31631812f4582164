/*
 * Gives callers the COM objects held inside add-in wrapper objects (Field, SuperDoc, RID) and the
 * array form of a DBDialogConfig, but only once an instance exists, which requires the one access
 * string the constructor accepts.
 */
using System;

using Zendelor.AddIn.DCore;
using Zendelor.AddIn.Export;
using Zendelor.AddIn.Import;
using Zendelor.AddIn.DCAT;
using Zendelor.AddIn.DFingerprint;
using Zendelor.AddIn.DRID;
using Zendelor.AddIn.Verify;
using Zendelor.AddIn.XClassify;

namespace Zendelor.AddIn.AddInManager
{
	public class ContextHelper
	{
		public ContextHelper(string Access)
		{
			// Any other string, null included, throws, so no instance can be made without it.
			if (Access != "ContextMagicKeyWord0815")
				throw new Exception("Access is not granted");
		}
		
		[CLSCompliant(false)]
		public Zendelor.DRID.Interop.IField GetCOMFieldFromVSTAField(Zendelor.AddIn.DRID.Field field)
		{
			return field.m_InternalDerivedCOMObject;
		}

		[CLSCompliant(false)]
		public Zendelor.DCore.Interop.SuperDoc GetCOMSuperDocFromVSTASuperDoc(Zendelor.AddIn.DCore.SuperDoc SuperDoc)
		{
			return SuperDoc.m_InternalCOMObject;
		}

		[CLSCompliant(false)]
		public Zendelor.DRID.Interop.RID GetCOMRIDFromVSTARID(Zendelor.AddIn.DRID.RID RID)
		{
			return RID.m_InternalDerivedCOMObject;
		}

		[CLSCompliant(false)]
		public object[] GetCOMRepresentationFromDBDialogConfig(Zendelor.AddIn.Verify.DBDialogConfig DBConfig)
		{
			// Delegates to DBDialogConfig.GetCOMRepresentation, which builds a 13-slot array of
			// settings and per-column arrays.
			return Zendelor.AddIn.Verify.DBDialogConfig.GetCOMRepresentation(DBConfig);
		}
	}
}
