/*
 * Names the sources an alternatives list can come from, valued 0 to 3 in declaration order.
 */
namespace Zendelor.AddIn.Verify
{
	[global::System.Runtime.InteropServices.ComVisibleAttribute(false)]
	public enum EAlternativesListSource
	{
		vlsAlterenatives,
		vlsScriptCompletions,
		vlsDBMatch,
		vlsFreeTextCompletions,
	}
}
