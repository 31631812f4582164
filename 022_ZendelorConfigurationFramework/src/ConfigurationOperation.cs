/*
 * Three operations numbered 0 to 2; Store shares Save's value, 2.
 */
using System.Runtime.InteropServices;

namespace Zendelor.Configuration.Framework
{
	[ComVisible(false)]
	public enum ConfigurationOperation
	{
		Load = 0,
		Create,
		Save,
		Store = Save
	}
}
