/*
 * Script contexts 0 to 5. Even values carry Data in the name and odd values carry Comp.
 */
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.DCore
{
	[ComVisible(false)]
	public enum EScriptContext
	{
		crscDataScriptEngine = 0,
		crscCompScriptEngine = 1,
		crscDataScriptLoading = 2,
		crscCompScriptLoading = 3,
		crscDataScriptEvent = 4,
		crscCompScriptEvent = 5,
	}
}
