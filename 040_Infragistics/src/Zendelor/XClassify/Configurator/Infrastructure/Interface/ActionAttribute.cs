/*
 * Method attribute carrying an action name; a method may carry several, overrides inherit them,
 * and the name remains settable afterwards.
 */
using System;

namespace Zendelor.XClassify.Configurator.Infrastructure.Interface
{
	[AttributeUsage(AttributeTargets.Method, AllowMultiple=true, Inherited=true)]
	public class ActionAttribute: Attribute
	{
		private string _actionName;
		public ActionAttribute(string actionName)
		{
			_actionName = actionName;
		}
		public string ActionName
		{
			get => _actionName;
			set => _actionName = value;
		}

	}
}
