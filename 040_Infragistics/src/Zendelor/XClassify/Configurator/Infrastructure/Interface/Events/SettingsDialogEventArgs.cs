/*
 * Cancelable event data that hands a settings dialog to handlers, optionally with the
 * SmartPartInfo that goes with it; the inherited Cancel flag lets a handler signal cancellation.
 */
using System.ComponentModel;
using Microsoft.Practices.CompositeUI.SmartParts;
using Zendelor.XClassify.Configurator.Infrastructure.Interface.Services;

namespace Zendelor.XClassify.Configurator.Infrastructure.Interface.Events
{
	public class SettingsDialogEventArgs : CancelEventArgs
	{
		public ISettingsDialog SettingsDialog => _settingsDialog;

		public SmartPartInfo SmartPartInfo => _spi;

		/// <summary>
		/// Stays null when the single-argument constructor is used, so SmartPartInfo then returns
		/// null.
		/// </summary>
		private Microsoft.Practices.CompositeUI.SmartParts.SmartPartInfo _spi = null;

		private ISettingsDialog _settingsDialog;

		public SettingsDialogEventArgs(Zendelor.XClassify.Configurator.Infrastructure.Interface.Services.ISettingsDialog settingsDialog)
			: base()
		{
			_settingsDialog = settingsDialog;
		}

		public SettingsDialogEventArgs(Zendelor.XClassify.Configurator.Infrastructure.Interface.Services.ISettingsDialog settingsDialog, Microsoft.Practices.CompositeUI.SmartParts.SmartPartInfo spi)
			: base()
		{
			_settingsDialog = settingsDialog;
			_spi = spi;
		}

	}
}
