/*
 * Wraps an IConfigRoot for COM callers, exposes it through a settable property and takes charge of
 * disposing it. The constructor logs assembly and AppDomain details via Trace before it stores the
 * root. An explicit Dispose and the finalizer both go through the private Dispose(bool), which
 * disposes the wrapped root only on the first pass.
 */
using System;
using System.Diagnostics;
using Zendelor.Configuration.Framework;
using System.Runtime.InteropServices;

namespace Zendelor.Configuration.XClassify
{
	[Guid("26ee7b25-cd80-4ad7-8129-1f8c54cc11df")]	
	[ProgId("Zendelor.XConfig.ConfigRootWrapper")]
	[ClassInterface(ClassInterfaceType.None)]
	public class ConfigRootWrapper : System.IDisposable
	{
		private IConfigRoot _configRoot = null;

		#region Trace

		internal void trace(string csSource)
		{
			Trace.WriteLine("Zendelor.Configuration.ConfigRootWrapper::" + csSource);
		}
		internal void trace(string csSource, string message)
		{
			Trace.WriteLine("Zendelor.Configuration.ConfigRootWrapper::" + csSource + ": " + message);
		}
		/// <summary>
		/// string.Format throws FormatException when the placeholders and args disagree, and
		/// nothing here catches it.
		/// </summary>
		private void trace(string source, string format, params object[] args)
		{
			string message = string.Format(format, args);
			Trace.WriteLine("Zendelor.Configuration.ConfigRootWrapper::" + source + ": " + message);
		}

		#endregion

		// Accessors

		public IConfigRoot ConfigRoot
		{
			get {	return _configRoot; }
			set {	_configRoot = value; }
		}

		// Ctrs

		public ConfigRootWrapper(IConfigRoot configRoot)
		{
			trace(".ctor(o)", "assembly={0} fullname={1}", GetType().Assembly.Location, GetType().Assembly.FullName);
			trace(".ctor(o)", "AppDomain Name={0} Id={1} IsDefault={2} RelativeSearchPath={3} BaseDirectory={4}"
				, AppDomain.CurrentDomain.FriendlyName
				, AppDomain.CurrentDomain.Id
				, AppDomain.CurrentDomain.IsDefaultAppDomain()
				, AppDomain.CurrentDomain.RelativeSearchPath
				, AppDomain.CurrentDomain.BaseDirectory
				);
			_configRoot = configRoot;
		}

		#region IDisposable Members

		/// <summary>
		/// Explicit implementation, so it is reachable only through an IDisposable reference or a
		/// using block; SuppressFinalize keeps the finalizer from running a second pass afterwards.
		/// </summary>
		void System.IDisposable.Dispose()
		{
			Dispose(true);
			System.GC.SuppressFinalize(this);
		}

		~ConfigRootWrapper()
		{
			Trace.WriteLine("Zendelor.Configuration.ConfigRootWrapper::~" + "ConfigRootWrapper");
			Dispose( false );
		}

		/// <summary>
		/// Once true, later Dispose calls only write the trace line and leave the root alone.
		/// </summary>
		private bool disposed = false;
		private void Dispose(bool disposing)
		{
			Trace.WriteLine("Zendelor.Configuration.ConfigRootWrapper::Dispose");
			if (!disposed)
			{
				if (_configRoot != null)
					((IDisposable)_configRoot).Dispose();
				_configRoot = null;
			}
			disposed = true;
		}

		#endregion
	}
}
