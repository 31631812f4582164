using System;
using System.Windows.Forms;
using Microsoft.Practices.CompositeUI;
using Microsoft.Practices.CompositeUI.SmartParts;
using Microsoft.Practices.CompositeUI.WinForms;
using Zendelor.XClassify.Configurator.Infrastructure.Interface.Services;

namespace Zendelor.XClassify.Configurator.Infrastructure.Interface
{
    /// <summary>
    /// Lighter presenter with only WorkItem and trace service injected. It has no config, message
    /// or status services and no ConfigAvailable check.
    /// </summary>
    public abstract class SimplePresenter<TView>:IDisposable
    {
        // ---------------------------------------------------------
        //                           GETTERS/SETTERS
        // ---------------------------------------------------------

        #region GETTERS/SETTERS

        public TView View
        {
            get
            { return _view; }

            [System.Diagnostics.DebuggerStepThrough]
            set
            {
                // OnViewSet runs on every assignment, including null and before the WorkItem is
                // injected; Presenter checks ConfigAvailable first.
                _view = value;
                OnViewSet();
            }
        }

        #endregion

        // ---------------------------------------------------------

		protected TView _view;

        /// <summary>
        /// Subclasses can set these fields directly; writing _view this way skips OnViewSet.
        /// </summary>
        protected WorkItem _workItem; 

		/// <summary>
        /// Enthält den Trace-Dienst
        /// </summary>
        protected ITraceService _t;

        #region METHODEN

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

		/// <summary>
		/// Setzen oder Abruf des Trace Services
		/// </summary>
		[ServiceDependency]
		public ITraceService TraceService
		{
			[System.Diagnostics.DebuggerStepThrough]
			get { return _t; }
			// A null or empty TraceSwitchName shares the injected service; any other name gets a
			// child. The virtual names are read during injection.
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

		protected virtual void CloseView()
		{
			// Requires WorkItem to be set. Unlike Presenter, this does not unregister embedded
			// workspaces before closing.
			var wl = WorkItem.Services.Get<IWorkspaceLocatorService>();
			IWorkspace ws = wl.FindContainingWorkspace(WorkItem, View);
			if (ws == null) return;
			
			ws.Close(View);

		}


		/// <summary>
        /// Diese Methode wird für den IPresenter nach OnBindingComplete aufgerufen
		/// </summary>
        public virtual void OnViewReady()
        {
        }

		/// <summary>
        /// Diese Methode wird bei Änderung der richtigen View aufgerufen, hier kann jetzt erst auf die View Controls zugegriffen werden, da
        /// setter(View) nach InitializeController() aufgerufen wird. Der Controller muss von IWorkItemController und die View von Control ableiten.
        /// </summary>
        protected virtual void OnViewSet()
        {
        }

        /// <summary>
        /// Standard destructor pattern
        /// </summary>
        ~SimplePresenter()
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

        #endregion

		protected virtual void Dispose(bool disposing)
		{
			// Only an explicit Dispose touches the WorkItem, never the finalizer.
			if (!disposing)
				return;

			if (_workItem != null)
				_workItem.Items.Remove(this);
		}
	}
}
