/*
 * Event data that hands a DetectionParameter to the handlers of a settings-save event; its setter
 * lets a handler replace the parameter.
 */
using System;
using System.Runtime.InteropServices;

namespace Zendelor.BlankPageDetection
{
	[ComVisible(false)]
	public class SaveSettingsEventArgs : EventArgs
	{
		DetectionParameter _parameter;
		public SaveSettingsEventArgs(DetectionParameter parameter)
		{
			_parameter = parameter;
		}
		public DetectionParameter Parameter
		{
			get
			{
				return _parameter;
			}
			set
			{
				_parameter = value;
			}
		}

	}
}
