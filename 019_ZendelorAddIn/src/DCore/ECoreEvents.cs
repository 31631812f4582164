/*
 * Core event bits 1 to 32, one per event, combined with OR; creOnCIDRequest | creOnCIDArrived is
 * 3.
 */
using System;
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DCore
{
	[Flags]
	[ComVisible(false)]
	public enum ECoreEvents
	{
		creOnCIDRequest = 1,
		creOnCIDArrived = 2,
		creOnScriptErrorEx = 4,
		creOnCompCfgChanged = 8,
		creOnClientSwitch = 16,
		creOnLogMessage = 32,
	}
}
