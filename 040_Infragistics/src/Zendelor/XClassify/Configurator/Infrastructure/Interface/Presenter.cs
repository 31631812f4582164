using System;
using System.Windows.Forms;
using Microsoft.Practices.CompositeUI;
using Microsoft.Practices.CompositeUI.SmartParts;
using Microsoft.Practices.CompositeUI.WinForms;

using Zendelor.XClassify.Configurator.Infrastructure.Interface.Services;
using System.Collections.Generic;

namespace Zendelor.XClassify.Configurator.Infrastructure.Interface
{
	/// <summary>
	/// Base for view presenters. It holds the view and its WorkItem, plus the shared services that
	/// the container injects through the ServiceDependency properties. Dispose removes the
	/// presenter from the WorkItem's items again.
	/// </summary>
	public abstract class Presenter<TView> : IDisposable
	{
		// ---------------------------------------------------------

		private TView _view; 

        /// <summary>
        /// Enthält den Verantwortlichen
        /// </summary>
        private WorkItem _workItem; 

		/// <summary>
        /// Enthält den Verwaltungsdienst für die Anzeige von Fehlermeldungen
        /// </summary>
        private IMessageBoxService _messageBoxService;

		/// <summary>
        /// Enthält den Statusberichtsdienst
        /// </summary>
        protected IStatusReportService _statusReportService;

		/// <summary>
        /// Enthält den Trace-Dienst
        /// </summary>
        protected ITraceService _t;

		/// <summary>
        /// Enthält den Config-Dienst
        /// </summary>
        protected IConfigService _c;

		// ---------------------------------------------------------
		//                           GETTERS/SETTERS
		// ---------------------------------------------------------

        #region GETTERS/SETTERS

        public TView View
        {
            [System.Diagnostics.DebuggerStepThrough]
            get { return _view; }
            set 
            { 
                // The view is always stored, but OnViewSet runs only when ConfigAvailable holds. A
                // view assigned before the WorkItem is injected, or while the application is
                // closing, gets no OnViewSet call.
                _view = value;
                if (!ConfigAvailable) return;
                OnViewSet();
            }
        }

		// ---------------------------------------------------------

        /// <summary>
        /// Vom Container ist ein Verantwortlicher zuweisbar
        /// </summary>
        [ServiceDependency]
		public WorkItem WorkItem
        {
            [System.Diagnostics.DebuggerStepThrough]
            get { return _workItem; }
            set { _workItem = value; }
        }

		// ---------------------------------------------------------

		/// <summary>
		/// Setzen oder Abruf des MessageBox Services
		/// </summary>
		[ServiceDependency]
		public IMessageBoxService MessageBoxService
		{
			[System.Diagnostics.DebuggerStepThrough]
			get { return _messageBoxService; }
			set { _messageBoxService = value; }
		}

		// ---------------------------------------------------------

		/// <summary>
		/// Setzen oder Abruf des Status Services
		/// </summary>
		[ServiceDependency]
		public IStatusReportService StatusReportService
		{
			[System.Diagnostics.DebuggerStepThrough]
			get { return _statusReportService; }
			set { _statusReportService = value; }
		}

		// ---------------------------------------------------------

		/// <summary>
		/// Setzen oder Abruf des Trace Services
		/// </summary>
		[ServiceDependency]
		public ITraceService TraceService
		{
			[System.Diagnostics.DebuggerStepThrough]
			get { return _t; }
			// A null or empty TraceSwitchName shares the injected trace service as is; any other
			// name gets a child of it. The virtual names are read during injection, so overrides
			// must not rely on state set later.
			set 
			{ 
				// Wird für den Presenter ein eigener Trace-Ausgie angelegt ?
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
			get { return null; }
		}

		/// <summary>
		/// Title des TraceSwitch-Objekt
		/// </summary>
		protected virtual string TraceObjectName
		{
			get { return string.Empty; }
		}

		// ---------------------------------------------------------

		/// <summary>
		/// Setzen oder Abruf des Config Services
		/// </summary>
		[ServiceDependency]
		public IConfigService ConfigService
		{
			[System.Diagnostics.DebuggerStepThrough]
			get { return _c; }
			set { _c = value; }
		}

        /// <summary>
        /// Bereitschaftstatus der Konfigurationsdialogboxfunktionen
        /// </summary>
        public bool ConfigAvailable
        {
            get
            {
                // All checks must pass. A missing config service does not block; only a present
                // one that reports AppClosing does.
                if (_workItem == null) return false;
                if (_workItem.Status == WorkItemStatus.Terminated) return false;
                if (_view == null) return false;
                if (_c != null && _c.env.AppClosing) return false;
                return true;
            }
        }

        #endregion

		// ---------------------------------------------------------
		//                           METHODEN
		// ---------------------------------------------------------

		protected virtual void CloseView()
		{
			// Does nothing if no workspace holds the view. Embedded workspaces are removed from
			// the WorkItem while the view's controls can still be walked, before the containing
			// workspace closes it.
			var wl = WorkItem.Services.Get<IWorkspaceLocatorService>();
			IWorkspace ws = wl.FindContainingWorkspace(WorkItem, View);
			if (ws == null) return;
			
			UnregisterEmbeddedWorkspaces();
			ws.Close(View);
		}

		/// <summary>
		/// Removes the view from the WorkItem items if it is there, then disposes this presenter,
		/// which also removes the presenter itself. Dispose runs even without a WorkItem.
		/// </summary>
		protected void OnCloseSettingsPane()
		{
			if (WorkItem != null)
			{
				// Remove the view object so we can be garbage collected
				if (WorkItem.Items.ContainsObject(View)) 
				{
					if (_t != null)
						_t.trace("OnCloseSettingsPane", "disposing View");
					WorkItem.Items.Remove(View);
				}
			}
			Dispose();			
		}

		// ---------------------------------------------------------

		protected void UnregisterEmbeddedWorkspaces()
		{
			var wl = WorkItem.Services.Get<IWorkspaceLocatorService>();
			IWorkspace ws = wl.FindContainingWorkspace(WorkItem, View);
			if (ws == null) return;
			// Only a Control shown in a WindowWorkspace is walked; views in other workspaces keep
			// their embedded workspaces registered.
			if (ws is WindowWorkspace)
			{
				if (View is Control)
				{
					unregisterEmbeddedWorkspaces(View as Control);
				}
			}
		}

		/// <summary>
		/// Depth first: a control's children are handled before the control itself, so nested
		/// workspaces are removed before the ones that contain them.
		/// </summary>
		private void unregisterEmbeddedWorkspaces(Control ctrl)
		{
			foreach (Control c in ctrl.Controls)
			{
				unregisterEmbeddedWorkspaces(c);
				IWorkspace emw = c as IWorkspace;
				if (emw != null)
				{
					if (WorkItem.Workspaces.ContainsObject(emw))
					{
						if (_t != null)
							_t.trace("UnregisterEmbeddedWorkspaces", "removing wks " + emw.ToString());
						WorkItem.Workspaces.Remove(emw);
					}
				}
			}
		}

		// ---------------------------------------------------------

        /// <summary>
		/// Diese Methode wird für den IPresenter nach OnBindingComplete aufgerufen
		/// </summary>
        public virtual void OnViewReady()
        {
        }

		/// <summary>
        /// Diese Methode wird bei Änderung der richtigen View aufgerufen, hier kann jetzt erst
        /// auf die View Controls zugegriffen werden, da setter(View) nach InitializeController() 
        /// aufgerufen wird. Der Controller muss von IWorkItemController und die View von Control
        /// ableiten.
        /// </summary>
        protected virtual void OnViewSet()
        {
        }

        /// <summary>
        /// Standard destructor pattern
        /// </summary>
        ~Presenter()
        {
            Dispose(false);
        }

        /// <summary>
        /// Standard Dispose method
        /// </summary>
        public void Dispose()
        {
            // Dispose any service references we maintain
            Dispose(true);

            // Let the garbage collector know already that the destructor
            // does not need to be called.
            GC.SuppressFinalize(this);
        }

		protected virtual void Dispose(bool disposing)
		{
			// The finalizer path leaves the WorkItem alone, because other managed objects may
			// already be finalized; only an explicit Dispose removes the presenter.
			if (!disposing)
				return;

			if (_workItem != null) _workItem.Items.Remove(this);
		}
	}
}
