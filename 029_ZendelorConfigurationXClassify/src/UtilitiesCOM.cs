/*
 * Exposes the injected and syscfg flag checks from Utilities to COM through an AutoDual class
 * interface. Each method forwards its argument unchanged. The V variants accept Object and cast it
 * to CID or DGraph, so any other type raises InvalidCastException before Utilities is reached.
 */
using System;
using System.Runtime.InteropServices;

using Zendelor.DCID.Interop;
using Zendelor.LibDGraph2.Interop;

namespace Zendelor.Configuration.XClassify
{
	[Guid("26ee7b11-cd80-4ad7-8129-1f8c54cc11df")]
	[ClassInterface(ClassInterfaceType.AutoDual)]
	[ProgId("Zendelor.XConfig.UtilitiesCOM")]
	public class UtilitiesCOM
	{
		/// <summary>
		/// Check if the project is injected
		/// </summary>
		public bool IsProjectInjected(CID cid)
		{
			return Utilities.IsProjectInjected(cid);
		}
		public bool IsProjectInjectedDGraph(DGraph dgraph)
		{
			return Utilities.IsProjectInjectedDGraph(dgraph);
		}
		public bool IsProjectInjectedV(Object cid)
		{
			return Utilities.IsProjectInjected((CID)cid);
		}
		public bool IsProjectInjectedDGraphV(Object dgraph)
		{
			return Utilities.IsProjectInjectedDGraph((DGraph)dgraph);
		}

		/// <summary>
		/// Check if the project is a syscfg project
		/// </summary>
		public bool IsSysCfgProject(CID cid)
		{
			return Utilities.IsSysCfgProject(cid);
		}
		public bool IsSysCfgProjectDGraph(DGraph dgraph)
		{
			return Utilities.IsSysCfgProjectDGraph(dgraph);
		}
		public bool IsSysCfgProjectV(Object cid)
		{
			return Utilities.IsSysCfgProject((CID)cid);
		}
		public bool IsSysCfgProjectDGraphV(Object dgraph)
		{
			return Utilities.IsSysCfgProjectDGraph((DGraph)dgraph);
		}
	}
}
