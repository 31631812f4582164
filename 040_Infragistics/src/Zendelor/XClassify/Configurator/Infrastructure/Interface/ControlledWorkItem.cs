using Microsoft.Practices.CompositeUI;
using Microsoft.Practices.CompositeUI.Services;

using Zendelor.XClassify.Configurator.Infrastructure.Interface.Events;

namespace Zendelor.XClassify.Configurator.Infrastructure.Interface
{
	/// <summary>
	/// A basic workitem which has a controller.
	/// </summary>
	public sealed class ControlledWorkItem<TController>: WorkItem
		where TController: IWorkItemController
	{
		private TController _controller;

		public TController Controller
		{
			get => _controller;
		}

		public override void OnBuiltUp(string id) 
		{
			base.OnBuiltUp(id);

			// Add a controller and execute code when a new instance is added.
			_controller = Items.AddNew<TController>();
		}
	}
}
