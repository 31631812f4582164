/*
 * Base controller whose work item and services are injected through ServiceDependency properties.
 * The action catalog is not stored: each read fetches it from the work item's services. Setting
 * TraceService stores the injected service itself when TraceSwitchName is null or empty. When a
 * subclass overrides TraceSwitchName with a non-empty name, it stores a child created from that
 * name and TraceObjectName instead. Run is an empty virtual hook for subclasses.
 */
using System.Windows.Forms;
using Microsoft.Practices.CompositeUI;
using Microsoft.Practices.CompositeUI.SmartParts;
using Microsoft.Practices.CompositeUI.WinForms;

using Zendelor.XClassify.Configurator.Infrastructure.Interface.Services;

namespace Zendelor.XClassify.Configurator.Infrastructure.Interface
{
    public abstract class WorkItemController : IWorkItemController
    {
        // ---------------------------------------------------------

        private WorkItem _workItem;  

        protected IMessageBoxService _messageBoxService;

        protected IStatusReportService _statusReportService;

        protected ITraceService _t;

		protected IConfigService _c;

        // ---------------------------------------------------------
        //                           GETTERS/SETTERS
        // ---------------------------------------------------------

        #region GETTERS/SETTERS

        [ServiceDependency]
        public WorkItem WorkItem
        {
            get { return _workItem; }
            set { _workItem = value; }
        }

        [ServiceDependency]
        public IMessageBoxService MessageBoxService
        {
            get { return _messageBoxService; }

            set { _messageBoxService = value; }
        } 

        [ServiceDependency]
        public IStatusReportService StatusReportService
        {
            get { return _statusReportService; }

            set { _statusReportService = value; }
        }


		public IActionCatalogService ActionCatalogService
		{
			// This is read through WorkItem each time, with no null check, so it needs WorkItem to
			// be injected first.
			get { return _workItem.Services.Get<IActionCatalogService>(); }
		}


		[ServiceDependency]
		public ITraceService TraceService
		{
			get { return _t; }
			// For example, with TraceSwitchName returning a non-empty name, _t becomes
			// value.CreateChild(name, TraceObjectName); with the default null, _t is value itself.
			set 
			{ 
				// Wird für den Controller ein eigener Trace-Ausgie angelegt ?
				if (string.IsNullOrEmpty(TraceSwitchName))
					_t = value;
				else
					_t = value.CreateChild(TraceSwitchName, TraceObjectName);
			}
		}

		/// <summary>
		/// Eindeutiger Name  des TraceSwitch-Objekt
		/// </summary>
		protected virtual string TraceSwitchName
		{
			// Null or empty means no child trace service is created and the injected one is used
			// as it is.
			get { return null; }
		}

		/// <summary>
		/// Title des TraceSwitch-Objekt
		/// </summary>
		protected virtual string TraceObjectName
		{
			get { return string.Empty; }
		}

		/// <value>The config service.</value>
		[ServiceDependency]
		public IConfigService ConfigService
		{
			get { return _c; }
			set { _c = value; }
		}


        #endregion

        public virtual void Run()
        {
        }
    }
}
