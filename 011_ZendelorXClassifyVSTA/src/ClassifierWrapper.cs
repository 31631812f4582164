/*
 * Wraps a COM document classifier behind a .NET class that checks state and arguments before
 * passing each call on. The classifier is created by its ProgID in Initialize, which must run
 * first. Initialize stores the controller, which the log helpers then use instead of plain Trace
 * output, and casts the COM object to IClassifier for all later calls. Each classify method checks
 * for disposal, initialization, a null SuperDoc and the expected document or sheet level, then
 * forwards to the matching IClassifier method; the Ex variants copy the returned IMatchItem
 * entries into MatchItem objects. Caught exceptions go to the debugger output and are rethrown.
 * Dispose marks the instance disposed, disposes the COM object and forces garbage collection.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Collections.Generic;
using System.Collections.ObjectModel;

using Zendelor.DCore.Interop;
using Zendelor.XClassify.Interface;

namespace Zendelor.XClassify.VSTA
{
	/// <summary>
	/// Immutable result of one match, holding the engine, class and confidence copied from an
	/// IMatchItem. Its constructor is internal, so callers outside this assembly only receive these
	/// from the Ex classify methods.
	/// </summary>
	public class MatchItem
	{
		public readonly string EngineName;
		public readonly string ClassName;
		public readonly double Confidence;

		internal MatchItem(string engineName, string className, double confidence)
		{
			EngineName = engineName;
			ClassName = className;
			Confidence = confidence;
		}
	}

	public class Classifier : IDisposable
	{
		/// <summary>
		/// Prefix put in front of every trace and debug-log source, so a message reads as this
		/// prefix, the source method name, a colon and the text.
		/// </summary>
		private const string csTraceModuleName = "Zendelor.XClassify.VSTA.Classifier::";

		private bool _disposed;
		/// <summary>
		/// Set by Initialize; while it is null, the log helpers fall back to Trace output.
		/// </summary>
		private Controller _controller;
		/// <summary>
		/// Raw COM object created from the ProgID; it is kept so clean can dispose it.
		/// </summary>
		private object _classifier;
		/// <summary>
		/// The same object cast to IClassifier; every forwarding method goes through this
		/// reference, and null means Initialize has not succeeded.
		/// </summary>
		private IClassifier _classifier2;

		/// <summary>
		/// Native debugger-output call used by safeTrace, which bypasses Trace listeners.
		/// </summary>
		[DllImport("kernel32.dll")]
		private static extern void OutputDebugString(string lpOutputString);
		
		/// <summary>
		/// Static helpers that write straight to the debugger output, used on exception and dispose
		/// paths; the trailing newline is added here because OutputDebugString does not append one.
		/// </summary>
		private static void safeTrace(string source, string message) { OutputDebugString(csTraceModuleName + source + ": " + message + System.Environment.NewLine); }
		private static void safeTraceException(string source, Exception e) { OutputDebugString(csTraceModuleName + source + ": exception" + "\r\n" + e.ToString() + System.Environment.NewLine); }

		private void trace(string source, string message) 
		{ 
			Trace.WriteLine(csTraceModuleName + source + ": " + message); 
		}

		/// <summary>
		/// string.Format throws FormatException if the format references an index beyond args, for
		/// example "{1}" with a single argument.
		/// </summary>
		private void trace(string source, string format, params object[] args)
		{ 
			string s = string.Format(format, args);
			Trace.WriteLine(csTraceModuleName + source + ": " + s); 
		}

		/// <summary>
		/// Once Initialize has stored a controller, the message goes to the controller's log as a
		/// process-flow entry. If LogMessage throws, the failure and then the original message go
		/// to Trace, so the text is not lost.
		/// </summary>
		private void logDebug(string source, string message) 
		{ 
			if (_controller == null)
				trace(source, message);
			else
			{
				try
				{
					_controller.LogMessage(ELogMsgSource.eMsgSource_Lib, ELogMsgCategory.eMsgCat_ProcessFlow, csTraceModuleName, source, message, null);
				}
				catch (Exception e)
				{
					trace(@"logDebug", @"exception occurs during XDCore.LogMessage: " + e.ToString());
					trace(source, message);
				}
			}
		}

		private void logDebug(string source, string format, params object[] args) 
		{ 
			if (_controller == null)
				trace(source, format, args);
			else
			{
				try
				{
					_controller.LogMessage(ELogMsgSource.eMsgSource_Lib, ELogMsgCategory.eMsgCat_ProcessFlow, csTraceModuleName, source, string.Format(format, args), null);
				}
				catch (Exception e)
				{
					trace(@"logDebug", @"exception occurs during XDCore.LogMessage: " + e.ToString());
					trace(source, string.Format(format, args));
				}
			}

		}

		/// <summary>
		/// Same routing as logDebug, but with the warning category and a fixed module name instead
		/// of csTraceModuleName; without a controller the source gets a "[WARNING]" suffix.
		/// </summary>
		private void logWarning(string source, string format, params object[] args) 
		{ 
			if (_controller == null)
				trace(source + "[WARNING]", format, args);
			else
			{
				try
				{
					_controller.LogMessage(ELogMsgSource.eMsgSource_Lib, ELogMsgCategory.eMsgCat_Warning, @"XClassify.ClassifierVSTA", source, string.Format(format, args), null);
				}
				catch (Exception e)
				{
					trace(@"logWarning", @"exception occurs during XDCore.LogMessage: " + e.ToString());
					trace(source, string.Format(format, args));
				}
			}
		}

		/// <summary>
		/// Error-category counterpart of logWarning; without a controller the source gets an
		/// "[ERROR]" suffix.
		/// </summary>
		private void logError(string source, string format, params object[] args) 
		{ 
			if (_controller == null)
				trace(source + "[ERROR]", format, args);
			else
			{
				try
				{
					_controller.LogMessage(ELogMsgSource.eMsgSource_Lib, ELogMsgCategory.eMsgCat_Error, @"XClassify.ClassifierVSTA", source, string.Format(format, args), null);
				}
				catch (Exception e)
				{
					trace(@"logError", @"exception occurs during XDCore.LogMessage: " + e.ToString());
					trace(source, string.Format(format, args));
				}
			}
		}
		
		/// <summary>
		/// Runs at the start of GetClassList, the classify methods and TestLoadClassifier. Because
		/// it comes before the initialization check, a disposed instance that was never initialized
		/// reports ObjectDisposedException rather than InvalidOperationException.
		/// </summary>
		private void checkDisposed(string methodName)
		{
			if (_disposed)
			{
				trace(methodName, "ERROR - Document.XClassify.Classifier instance already disposed");
				throw new ObjectDisposedException(@"Zendelor.XClassify.Classifier");
			}
		}

		#region IDisposable Members

		/// <summary>
		/// Runs the shared cleanup, then suppresses finalization for this object.
		/// </summary>
		public void Dispose()
		{
			trace(@"Dispose", "ext");
			Dispose(true);
			GC.SuppressFinalize(this);
		}

        /// <summary>
        /// The _disposed check makes a repeated Dispose a no-op: the first call sets the flag and
        /// runs clean, and later calls return right away. The flag is set before clean, so methods
        /// guarded by checkDisposed already throw while cleanup runs.
        /// </summary>
        private void Dispose(Boolean disposing)
		{
            safeTrace(@"Dispose", "internal");
			if (_disposed)
				return;
			// Free unmanaged resources
            _disposed = true;
            
			// Free managed resources
            _disposed = true;
            
			// Finally clean
            clean();
		}

        /// <summary>
        /// Disposes the COM object through its IDisposable interface and clears the reference. It
        /// then runs two collect-and-wait rounds, so objects whose finalizers ran in the first
        /// round can be collected in the second.
        /// </summary>
        private void clean()
        {
            safeTrace(@"clean", "");
            if (_classifier != null)
            {
                safeTrace(@"Dispose", @"dispose XClassify.ClassifierVSTA");
                (_classifier as IDisposable).Dispose();
                _classifier = null;
            }
            safeTrace(@"Dispose", @"force GC");
            GC.Collect();
            GC.WaitForPendingFinalizers();
            GC.Collect();
            GC.WaitForPendingFinalizers();
            safeTrace(@"Dispose", @"GC finished");
        }
        #endregion
		
		#region Classifier Members IClassifier
		
		/// <summary>
		/// Only writes diagnostic traces about the loading assembly and the current AppDomain; no
		/// COM object is created here, so Initialize must follow before any classification.
		/// </summary>
		public Classifier()
		{
			try
			{
				trace(@".ctor", "");
                trace(@".ctor", @"assembly={0} fullname={1}", GetType().Assembly.Location, GetType().Assembly.FullName);

                trace(@".ctor", @"AppDomain Name={0} Id={1} IsDefault={2} RelativeSearchPath={3} BaseDirectory={4}", 
                    AppDomain.CurrentDomain.FriendlyName,
                    AppDomain.CurrentDomain.Id,
                    AppDomain.CurrentDomain.IsDefaultAppDomain(),
                    AppDomain.CurrentDomain.RelativeSearchPath,
                    AppDomain.CurrentDomain.BaseDirectory
                    );

                // it's sure that path doesn't end with a backslash
                string bindir = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
                // bindir is computed only for this trace.
                trace(@".ctor", @"bindir={0}", bindir);
            }
			catch (Exception e)
			{
				// A bare throw rethrows the exception and keeps its original stack trace.
				safeTraceException(@".ctor", e);
				throw;
			}
		}

        public void Initialize(Controller coreController)
        {
            try
            {
                // The controller is stored before anything else, so the logDebug and logError
                // calls below already route into it.
                _controller = coreController;
                logDebug(@"Initialize", "create COM DocClassifier");

                // Late-bound creation by ProgID; the empty server name means the object is created
                // on the local machine.
                _classifier = Microsoft.VisualBasic.Interaction.CreateObject(@"Zendelor.XClassify.DocClassifier", string.Empty);

                _classifier2 = _classifier as IClassifier;
                // If the cast fails, the error is logged and thrown, but _classifier stays set, so
                // a later Dispose still reaches the created object.
                if (_classifier2 == null)
                {
                    logError(@"Initialize", "The COM DocClassifier doesn't support the interface Interface.IClassifier");
                    throw new Exception("The COM DocClassifier doesn't support the interface Interface.IClassifier");
                }

                // The COM classifier receives the same controller for its own setup.
                _classifier2.Initialize(coreController);
            }
            catch (Exception e)
            {
                safeTraceException(@"Initialize", e);
                throw;
            }
        }

		/// <summary>
		/// Forwards straight to IClassifier after the disposal check.
		/// </summary>
		public ReadOnlyCollection<string> GetClassList()
		{
			try
			{
				checkDisposed(@"GetClassList");
				trace(@"GetClassList", "");
				return _classifier2.GetClassList();
			}
			catch (Exception e)
			{
				safeTraceException(@"GetClassList", e);
				throw;
			}
		}
		
		public string ClassifyDocumentByFingerprints(SuperDoc sdDoc)
		{
			try
			{
				checkDisposed(@"ClassifyDocumentByFingerprints");
				if (_classifier2 == null)
					throw new InvalidOperationException("XClassify.Classifier is not yet initialized");
				if (sdDoc == null)
					throw new ArgumentNullException("sdDoc");
				// Level is compared as an int against the document-level enum value, so a
				// sheet-level SuperDoc passed here throws ArgumentOutOfRangeException carrying its
				// actual level. The sheet variants repeat this check for the sheet level, and both
				// forward to the same IClassifier method.
				if (sdDoc.Level != (int)ESuperDocLevel.eSuperDocLevel_Document)
					throw new ArgumentOutOfRangeException("sdDoc", sdDoc.Level, "A SuperDoc on the document level expected");

				return _classifier2.ClassifySuperDocByFingerprints(sdDoc);
			}
			catch (Exception e)
			{
				safeTraceException(@"ClassifyDocumentByFingerprints", e);
				throw;
			}
		}
		
		/// <summary>
		/// Same checks as ClassifyDocumentByFingerprints, except the SuperDoc must be on the sheet
		/// level.
		/// </summary>
		public string ClassifySheetByFingerprints(SuperDoc sdSheet)
		{
			try
			{
				checkDisposed(@"ClassifySheetByFingerprints");
				if (_classifier2 == null)
					throw new InvalidOperationException("XClassify.Classifier is not yet initialized");
				if (sdSheet == null)
					throw new ArgumentNullException("sdSheet");
				if (sdSheet.Level != (int)ESuperDocLevel.eSuperDocLevel_Sheet)
					throw new ArgumentOutOfRangeException("sdSheet", sdSheet.Level, "A SuperDoc on the sheet level expected");

				return _classifier2.ClassifySuperDocByFingerprints(sdSheet);
			}
			catch (Exception e)
			{
				safeTraceException(@"ClassifySheetByFingerprints", e);
				throw;
			}
		}
		
		/// <summary>
		/// Free-text counterpart of ClassifyDocumentByFingerprints, with identical checks in the
		/// same order.
		/// </summary>
		public string ClassifyDocumentByFreetext(SuperDoc sdDoc)
		{
			try
			{
				checkDisposed(@"ClassifyDocumentByFreetext");
				if (_classifier2 == null)
					throw new InvalidOperationException("XClassify.Classifier is not yet initialized");
				if (sdDoc == null)
					throw new ArgumentNullException("sdDoc");
				if (sdDoc.Level != (int)ESuperDocLevel.eSuperDocLevel_Document)
					throw new ArgumentOutOfRangeException("sdDoc", sdDoc.Level, "A SuperDoc on the document level expected");

				return _classifier2.ClassifySuperDocByFreetext(sdDoc);
			}
			catch (Exception e)
			{
				safeTraceException(@"ClassifyDocumentByFreetext", e);
				throw;
			}
		}
		
		public string ClassifySheetByFreetext(SuperDoc sdSheet)
		{
			try
			{
				checkDisposed(@"ClassifySheetByFreetext");
				if (_classifier2 == null)
					throw new InvalidOperationException("XClassify.Classifier is not yet initialized");
				if (sdSheet == null)
					throw new ArgumentNullException("sdSheet");
				if (sdSheet.Level != (int)ESuperDocLevel.eSuperDocLevel_Sheet)
					throw new ArgumentOutOfRangeException("sdSheet", sdSheet.Level, "A SuperDoc on the sheet level expected");

				return _classifier2.ClassifySuperDocByFreetext(sdSheet);
			}
			catch (Exception e)
			{
				safeTraceException(@"ClassifySheetByFreetext", e);
				throw;
			}
		}
		
		/// <summary>
		/// Forwards to the Ex method of IClassifier and converts its read-only IMatchItem
		/// collection into a new mutable list of MatchItem.
		/// </summary>
		public List<MatchItem> ClassifyDocumentByFingerprintsEx(SuperDoc sdDoc)
		{
			try
			{
				checkDisposed(@"ClassifyDocumentByFingerprintsEx");
				if (_classifier2 == null)
					throw new InvalidOperationException("XClassify.Classifier is not yet initialized");
				if (sdDoc == null)
					throw new ArgumentNullException("sdDoc");
				if (sdDoc.Level != (int)ESuperDocLevel.eSuperDocLevel_Document)
					throw new ArgumentOutOfRangeException("sdDoc", sdDoc.Level, "A SuperDoc on the document level expected");

				return convertMatchResult2(_classifier2.ClassifySuperDocByFingerprintsEx(sdDoc));
			}
			catch (Exception e)
			{
				safeTraceException(@"ClassifyDocumentByFingerprintsEx", e);
				throw;
			}
		}
		
		/// <summary>
		/// Sheet-level variant; only the level check differs from ClassifyDocumentByFingerprintsEx.
		/// </summary>
		public List<MatchItem> ClassifySheetByFingerprintsEx(SuperDoc sdSheet)
		{
			try
			{
				checkDisposed(@"ClassifySheetByFingerprintsEx");
				if (_classifier2 == null)
					throw new InvalidOperationException("XClassify.Classifier is not yet initialized");
				if (sdSheet == null)
					throw new ArgumentNullException("sdSheet");
				if (sdSheet.Level != (int)ESuperDocLevel.eSuperDocLevel_Sheet)
					throw new ArgumentOutOfRangeException("sdSheet", sdSheet.Level, "A SuperDoc on the sheet level expected");

				return convertMatchResult2(_classifier2.ClassifySuperDocByFingerprintsEx(sdSheet));
			}
			catch (Exception e)
			{
				safeTraceException(@"ClassifySheetByFingerprintsEx", e);
				throw;
			}
		}
		
		/// <summary>
		/// Free-text variant of ClassifyDocumentByFingerprintsEx, with the same checks and the same
		/// conversion.
		/// </summary>
		public List<MatchItem> ClassifyDocumentByFreetextEx(SuperDoc sdDoc)
		{
			try
			{
				checkDisposed(@"ClassifyDocumentByFreetextEx");
				if (_classifier2 == null)
					throw new InvalidOperationException("XClassify.Classifier is not yet initialized");
				if (sdDoc == null)
					throw new ArgumentNullException("sdDoc");
				if (sdDoc.Level != (int)ESuperDocLevel.eSuperDocLevel_Document)
					throw new ArgumentOutOfRangeException("sdDoc", sdDoc.Level, "A SuperDoc on the document level expected");

				return convertMatchResult2(_classifier2.ClassifySuperDocByFreetextEx(sdDoc));
			}
			catch (Exception e)
			{
				safeTraceException(@"ClassifyDocumentByFreetextEx", e);
				throw;
			}
		}
		
		public List<MatchItem> ClassifySheetByFreetextEx(SuperDoc sdSheet)
		{
			try
			{
				checkDisposed(@"ClassifySheetByFreetextEx");
				if (_classifier2 == null)
					throw new InvalidOperationException("XClassify.Classifier is not yet initialized");
				if (sdSheet == null)
					throw new ArgumentNullException("sdSheet");
				if (sdSheet.Level != (int)ESuperDocLevel.eSuperDocLevel_Sheet)
					throw new ArgumentOutOfRangeException("sdSheet", sdSheet.Level, "A SuperDoc on the sheet level expected");

				return convertMatchResult2(_classifier2.ClassifySuperDocByFreetextEx(sdSheet));
			}
			catch (Exception e)
			{
				safeTraceException(@"ClassifySheetByFreetextEx", e);
				throw;
			}
		}

		/// <summary>
		/// Copies each IMatchItem's properties into a new MatchItem and keeps the source order. The
		/// list is sized to the source count up front, so three matches give a list of capacity 3,
		/// and an empty result gives an empty list.
		/// </summary>
		private List<MatchItem> convertMatchResult2(ReadOnlyCollection<IMatchItem> matchResult)
		{
			List<MatchItem> items = new List<MatchItem>(matchResult.Count);
			foreach(IMatchItem item in matchResult)
				items.Add(new MatchItem(item.EngineName, item.ClassName, item.Confidence));

			return items;
		}

		/// <summary>
		/// Checks, traces and exceptions use the name LoadClassifier rather than this method's own
		/// name. The path is passed unchanged to IClassifier.LoadClassifier.
		/// </summary>
		public void TestLoadClassifier(string universePath)
		{
			try
			{
				checkDisposed(@"LoadClassifier");
				if (_classifier2 == null)
					throw new InvalidOperationException("XClassify.Classifier is not yet initialized");

				trace(@"LoadClassifier", "universePath={0}", universePath);
				_classifier2.LoadClassifier(universePath);
			}
			catch (Exception e)
			{
				safeTraceException(@"LoadClassifier", e);
				throw;
			}
		}
		
		#endregion
	}
}
