/*
 * Format field options that return their DCore representation as an untyped object.
 */
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DCore
{
	[ComVisible(false)]
	public interface IFormatFieldOptions
	{
		object GetDCoreRepresentation();
	}
}
