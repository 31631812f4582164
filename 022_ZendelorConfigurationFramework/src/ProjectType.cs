using System.Runtime.InteropServices;

namespace Zendelor.Configuration.Framework
{
	/// <summary>
	/// Distinguishes OCR projects from system configuration projects.
	/// </summary>
	[ComVisible(false)]
	public enum ProjectType
	{
		Jalnevo,
		SysCfg
	}
}
