/*
 * Connector feature bits, each a single power of two from 1 to 1024, combined with OR. For
 * example, crcfMultiCID | crcfMultiClient gives 12, which can be tested with & or HasFlag.
 */
using System;
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DCore
{
	[Flags]
	[ComVisible(false)]
	public enum EConnectorFeatures
	{
		crcfFullTreeOnly = 1,
		crcfSingleDocInstanceOnly = 2,
		crcfMultiCID = 4,
		crcfMultiClient = 8,
		crcfAuditChannel = 16,
		crcfCounters = 32,
		crcfUserSpaces = 64,
		crcfXCfgFileGroups = 128,
		crcfSdSerialization = 256,
		crcfProfileParams = 512,
		crcfStatistics = 1024,
	}
}
