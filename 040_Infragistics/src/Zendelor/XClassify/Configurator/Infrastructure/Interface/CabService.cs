using System;
using System.Runtime.InteropServices;


using System.Windows.Forms;
using Microsoft.Practices.CompositeUI;
using Microsoft.Practices.CompositeUI.Collections;

using Zendelor.XClassify.Configurator.Infrastructure.Interface.Services;

namespace Zendelor.XClassify.Configurator.Infrastructure.Interface
{
	/// <summary>
	/// Represents an object that has a dependent resource.
	/// </summary>
	public abstract class CabService:
		IDisposable
	{
		private WorkItem _workItem;
		protected IMessageBoxService _mbs;
		protected IStatusReportService _srs;
		protected ITraceService _t;
		protected IConfigService _c;
		private bool _runDone;

		/// <summary>
		/// Triggers when necessary services and ui extension sites are added by the building mechanisms.
		/// </summary>
		protected abstract void OnRun();

    /// <summary>
    /// Raw debugger output is used for disposal tracing, so it does not depend on trace or config
    /// services that may already be gone.
    /// </summary>
    [DllImport("kernel32.dll", EntryPoint = "OutputDebugString")]
    static extern void OutputDebugString(string source);

    [ServiceDependency]
		public WorkItem WorkItem
		{
			get => _workItem;
			// Each injected dependency calls checkRun, because the container sets them in no fixed
			// order; OnRun fires once, after the last of the five arrives.
			set 
			{
				_workItem = value;
				checkRun();
			}
		}

    [ServiceDependency]
    public IMessageBoxService MessageBoxService
    {
      get => _mbs;
      set 
      {
        _mbs = value;
        checkRun();
      }
    }

    [ServiceDependency]
    public IStatusReportService StatusReportService
    {
      get => _srs;
      set
      {
        _srs = value;
        checkRun();
      }
    }

    [ServiceDependency]
    public ITraceService TraceService
    {
      get => _t;
      set
      {
        // When a derived class names a trace switch, it gets a child trace service for that switch
        // instead of the shared one.
        _t = string.IsNullOrEmpty(TraceSwitchName) ? (ITraceService)value : value.CreateChild(TraceSwitchName, TraceObjectName);
        checkRun();
      }
    }

		/// <summary>
		/// Overrides are read from within the TraceService setter, which can run before the derived
		/// constructor body has finished, so they should return constants.
		/// </summary>
		protected virtual string TraceSwitchName => null;

		protected virtual string TraceObjectName => string.Empty;

		[ServiceDependency]
		public IConfigService ConfigService
		{
			get => _c;
			set 
			{
				_c = value;
				checkRun();
			}
		}


		/// <summary>
		/// The _runDone flag ensures OnRun runs only once, even if a dependency is injected again
		/// later.
		/// </summary>
		private void checkRun() 
		{
			if (_workItem		  != null &&
				_mbs    != null &&
        _srs    != null &&
				_t		    != null && 
        _c      != null && 
				!_runDone) 
			{
				_runDone = true;
				OnRun();
			}
		}

		/// <summary>
		/// Reports false once the work item is missing or terminated or the application is closing,
		/// so callers can skip config access during shutdown.
		/// </summary>
		public bool ConfigAvailable
		{
			get 
			{
				if (_workItem == null)
					return false;

				if (_workItem.Status == WorkItemStatus.Terminated)
					return false;

				if (_c != null && _c.env.AppClosing)
					return false;

				return true;
			}
		}

		#region IDisposable Members

		/// <summary>
		/// The finalizer passes false, so the work item, which is itself managed, is not touched
		/// from the finalizer thread.
		/// </summary>
		~CabService()
		{
			Dispose(false);
		}

		public void Dispose() 
		{
			safeTrace("Dispose");

			// Dispose() calls Dispose(true)
			Dispose(true);

			// tell the GC that the Finalize process no longer needs
			// to be run for this object.
			GC.SuppressFinalize(this);
		}

		/// <summary>
		/// Derived class implementation of Dispose.
		/// </summary>
		protected virtual void Dispose(bool disposing) 
		{
			if(!_disposed) 
			{
				safeTrace("Dispose", "disposing=" + disposing);

				//this object is now disposed
				_disposed = true;

				//if the context is explicitly being disposed, release the
				//unmanaged and managed resources
				if(disposing) 
				{
					// release unmanaged object reference
					if (_workItem != null)
						_workItem.Items.Remove(this);
				}
			}
		}

		private bool _disposed;

		#endregion

    private void safeTrace(string source)
    {
      OutputDebugString("SolutionDesigner.Infrastructure::CabService::" + TraceObjectName + source + System.Environment.NewLine);
    }

    private void safeTrace(string source, string message)
    {
      OutputDebugString("SolutionDesigner.Infrastructure::CabService::" + TraceObjectName + source + ": " + message + System.Environment.NewLine);
    }
  }
}
