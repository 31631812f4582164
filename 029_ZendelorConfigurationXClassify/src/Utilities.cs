using System;
using System.Diagnostics;
using System.IO;

using Zendelor.DCID.Interop;
using Zendelor.LibDGraph2.Interop;
using Zendelor.Configuration.Framework;

namespace Zendelor.Configuration.XClassify
{
	[System.Runtime.InteropServices.ComVisible(false)]
	public class Utilities
	{
		/// <summary>
		/// Sets the DD inject flag, which is attached to a CID (=project) 
		/// basic configuration node. (NOT the xml file!) 
		/// This signals that the project is ready to be injected.
		/// </summary>
		public static void SetInjectFlag(CID cid, bool inject)
		{
			// Create a custom node for the DD, assuming that there is none
			DGraph dgraph = (DGraph)((ICID)cid).BaseConfiguration.get_CustomNode("dd");
			if (dgraph == null)
			{
				// With no "dd" node yet, a new graph is built; set_CustomNode below attaches it.
				dgraph = new DGraph();
			}

			((IDNode)((DGraph)dgraph).Root).set_Attribute("injected", inject ? "1" : "0");
			// Force the node to be added 
			((ICID)cid).BaseConfiguration.set_CustomNode("dd", dgraph);
		}

		/// <summary>
		/// Indicates whether a CID project is injected or not
		/// </summary>
		public static bool IsProjectInjected(CID cid)
		{
			DGraph dgraph = (DGraph)((ICID)cid).BaseConfiguration.get_CustomNode("dd");
			if (dgraph == null)
			{
				// there is no custom DD info, so the probability is quite high
				// that this is not an injected project
				return false;
			}
			string value = ((IDNode)((DGraph)dgraph).Root).get_Attribute("injected");

			// A missing attribute or any value other than "1" means not injected.
			return (value == "1");
		}
		public static bool IsProjectInjectedDGraph(DGraph dgraph)
		{
			// Reads the flag from a whole project graph instead of a CID, following the same "dd"
			// node and its Root child.
			DNode ddInfoNode = (DNode)((IDNode)((DGraph)dgraph).Root).GetDescendant("BASECONF/CUSTOM/ITEM[@NAME=\"dd\"]");
			if (ddInfoNode == null)
			{
				// there is no custom DD info, so the probability is quite high
				// that this is not an injected project
				return false;
			}
			ddInfoNode = (DNode)((IDNode)ddInfoNode).GetDescendant("Root");
			if (ddInfoNode == null)
			{
				// there is no custom DD info, so the probability is quite high
				// that this is not an injected project
				return false;
			}
			string value = ((IDNode)ddInfoNode).get_Attribute("injected");

			return (value == "1");
		}

		public static void SetSysCfgFlag(CID cid, bool value)
		{
			// Create a custom node for the syscfg flag, assuming that there is none
			DGraph dgraph = (DGraph)((ICID)cid).BaseConfiguration.get_CustomNode("syscfg");
			if (dgraph == null)
			{
				dgraph = new DGraph();
			}

			((IDNode)((DGraph)dgraph).Root).set_Attribute("value", value ? "1" : "0");
			// Force the node to be added 
			((ICID)cid).BaseConfiguration.set_CustomNode("syscfg", dgraph);
		}

		public static bool IsSysCfgProject(CID cid)
		{
			DGraph dgraph = (DGraph)((ICID)cid).BaseConfiguration.get_CustomNode("syscfg");
			if (dgraph == null)
			{
				// there is no custom info, so this is not a syscfg project
				return false;
			}
			string value = ((IDNode)((DGraph)dgraph).Root).get_Attribute("value");

			return (value == "1");
		}
		public static bool IsSysCfgProjectDGraph(DGraph dgraph)
		{
			// Same layout as the injected check, under the custom item named "syscfg".
			DNode syscfgInfoNode = (DNode)((IDNode)((DGraph)dgraph).Root).GetDescendant("BASECONF/CUSTOM/ITEM[@NAME=\"syscfg\"]");
			if (syscfgInfoNode == null)
			{
				// there is no custom syscfg info, so this is not a syscfg project
				return false;
			}
			syscfgInfoNode = (DNode)((IDNode)syscfgInfoNode).GetDescendant("Root");
			if (syscfgInfoNode == null)
			{
				// there is no custom syscfg info, so this is not a syscfg project
				return false;
			}
			string value = ((IDNode)syscfgInfoNode).get_Attribute("value");

			return (value == "1");
		}

		public static void CheckCIDvsDD(CID cid, IConfigRoot configObject, bool StrongCheck)
		{
			DDRoot ddRoot = (DDRoot)configObject;

			Zendelor.DCID.Interop.IVersion cidVersion = ((ICID)cid).Control.CurrentVersion;
			DGraph dgraph = (DGraph)((ICID)cid).BaseConfiguration.get_CustomNode("dd");
			// The "guid" attribute of the "dd" node must match the DD root Guid, compared as
			// strings.
			if (((IDNode)((DGraph)dgraph).Root).get_Attribute("guid") != ddRoot.Guid.ToString())
			{
				throw new InvalidDataException("Mismatched sub-projects CID="
					+ ((IDNode)((DGraph)dgraph).Root).get_Attribute("guid")
					+ " vs. DD=" + ddRoot.Guid.ToString());
			}
 
			// check for project version
			string cidVersionS = new Version(cidVersion).ToString();
			// A strong check requires an exact match of major, minor and revision.
			if (StrongCheck)
			{
				if (!ddRoot.Version.Equals(cidVersion))
				{
					throw new InvalidDataException("Incompatible project versions CID=" + cidVersionS + " vs. XClassify=" + ddRoot.Version.ToString());
				}
			}
			else
			{
				// In a lenient check, a DD version newer than the CID version fails. An older DD
				// version is only traced as a warning.
				if (ddRoot.Version.CompareTo(cidVersion) > 0)
				{
					throw new InvalidDataException("Incompatible project versions CID=" + cidVersionS + " vs. XClassify=" + ddRoot.Version.ToString());
				}
				else
					if (!ddRoot.Version.Equals(cidVersion))
				{
					Trace.WriteLine("Zendelor.Configuration.Project: warning: incompatible project versions CID=" + cidVersionS + " vs. XClassify=" + ddRoot.Version.ToString());
				}
			}
		}
	}
}
