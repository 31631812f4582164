namespace Zendelor.XClassify.Configurator.Infrastructure.Interface.Constants
{
	/// <summary>
	/// Class to manage state variables to keep state dependent information on <see cref="IWorkItemController.SaveState"/>.
	/// </summary>
	public class RootStateNames
	{
	}
}
