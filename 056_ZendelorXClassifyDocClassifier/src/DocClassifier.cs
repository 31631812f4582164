using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace Zendelor.XClassify.DocClassifier
{
	/// <summary>
	/// COM visible document classifier which matches documents against a trained XClassify universe.
	/// </summary>

	[ClassInterface(ClassInterfaceType.AutoDual)]
	[Guid("8c153c8e-a4c3-44a0-9954-607f6b3199b3")]
	[ProgId("Zendelor.XClassify.DocClassifier")]
	public class DocClassifier : IDisposable, Zendelor.XClassify.Interface.IClassifier,
			IDocClassifier
	{
		//--------------------------------------------------------------------------------
		// class methods
		//--------------------------------------------------------------------------------

		[DllImport("kernel32.dll")]
		private static extern void OutputDebugString(string lpOutputString);

		private const string csTraceModuleName = "XClassify.DocClassifier::";
		private void trace(string source)
		{
			Trace.WriteLine(csTraceModuleName + source);
		}
		private void trace(string source, string message)
		{
			Trace.WriteLine(csTraceModuleName + source + ": " + message);
		}
		private void trace(string source, string format, params object[] args)
		{
			string message = string.Format(format, args);
			Trace.WriteLine(csTraceModuleName + source + ": " + message);
		}

		private void logDebug(string source, string message)
		{
			// Without a controller, messages go only to Trace, for example in debug runs with no
			// host.
			if (_controller == null)
			{
				trace(source, message);
				return;
			}

			// A failure while logging must never replace the caller's own error. It is traced
			// together with the original message instead.
			try
			{
				_controller.LogMessage(
						Zendelor.DCore.Interop.ELogMsgSource.lmsComponent,
						Zendelor.DCore.Interop.ELogMsgCategory.lmcDebug,
						"XClassify.DocClassifier", source, message, null);
			}
			catch (Exception e)
			{
				trace("logDebug", "exception occurs during XDCore.LogMessage: " + e.ToString());
				trace(source, message);
			}
		}

		private void logDebug(string source, string format, params object[] args)
		{
			if (_controller == null)
			{
				trace(source, format, args);
				return;
			}

			try
			{
				_controller.LogMessage(
						Zendelor.DCore.Interop.ELogMsgSource.lmsComponent,
						Zendelor.DCore.Interop.ELogMsgCategory.lmcDebug,
						"XClassify.DocClassifier", source, string.Format(format, args), null);
			}
			catch (Exception e)
			{
				trace("logDebug", "exception occurs during XDCore.LogMessage: " + e.ToString());
				trace(source, string.Format(format, args));
			}
		}	// logDebug

		private void logWarning(string source, string format, params object[] args)
		{
			if (_controller == null)
			{
				trace(source + "[WARNING]", format, args);
				return;
			}

			try
			{
				_controller.LogMessage(
						Zendelor.DCore.Interop.ELogMsgSource.lmsComponent,
						Zendelor.DCore.Interop.ELogMsgCategory.lmcWarning,
						"XClassify.DocClassifier", source, string.Format(format, args), null);
			}
			catch (Exception e)
			{
				trace("logWarning", "exception occurs during XDCore.LogMessage: " + e.ToString());
				trace(source, string.Format(format, args));
			}
		}	// logWarning

		private void logError(string source, string format, params object[] args)
		{
			if (_controller == null)
			{
				trace(source + "[ERROR]", format, args);
				return;
			}

			try
			{
				_controller.LogMessage(
						Zendelor.DCore.Interop.ELogMsgSource.lmsComponent,
						Zendelor.DCore.Interop.ELogMsgCategory.lmcError,
						"XClassify.DocClassifier", source, string.Format(format, args), null);
			}
			catch (Exception e)
			{
				trace("logError", "exception occurs during XDCore.LogMessage: " + e.ToString());
				trace(source, string.Format(format, args));
			}
		}	// logError

		private void checkDisposed(string methodName)
		{
			if (_disposed)
			{
				trace(methodName, "ERROR - XClassify.DocClassifier instance already disposed");
				throw new ObjectDisposedException("XClassify.DocClassifier");
			}
		}	// checkDisposed

		/// <summary>
		/// A COMException is rewrapped without an inner exception, and any other exception is kept
		/// as the inner one. Either way the text carries the full ToString of the original.
		/// </summary>
		private Exception buildComException(string methodName, Exception ex)
		{
			trace("buildComException", "exception occurs in {0}", methodName);
			trace("buildComException", "exception message {0}", ex.Message);
			if (ex is COMException)
			{
				string origMessage = ex.ToString();
				trace(methodName, "ERROR - exception occurs: {0}", origMessage);
				return new COMException(methodName + ": " + origMessage);
			}
			else
			{
				string origMessage = ex.ToString();
				trace(methodName, "ERROR - exception occurs: {0}", origMessage);
				return new COMException(methodName + ": " + origMessage, ex);
			}
		}	// buildComException

		/// <summary>
		/// These write straight to the debugger output and do not touch _controller. They are
		/// therefore usable from Dispose and the finalizer.
		/// </summary>
		private static void safeTrace(string source)
		{
			OutputDebugString("XClassify::" + csTraceModuleName + source + Environment.NewLine);
		}

		private static void safeTrace(string source, string message)
		{
			OutputDebugString("XClassify::" + csTraceModuleName + source + ": " + message + Environment.NewLine);
		}

		private static void safeTraceException(string source, Exception e)
		{
			OutputDebugString("XClassify::" + csTraceModuleName + source + ": exception\r\n" + e.ToString() + Environment.NewLine);
		}

		//--------------------------------------------------------------------------------
		// instance data
		//--------------------------------------------------------------------------------

		private bool _debugMode = false;
		private Zendelor.Configuration.XClassify.ConfigRootWrapper _cw = null;
		private Zendelor.Configuration.XClassify.DDRoot _ddRoot = null;
		private Zendelor.XClassify.CLIX.Config.MatchCfg.MatchCfg _matchCfg = null;
		private Zendelor.XClassify.CLIX.RecoEngine _recoEngine = null;
		private Zendelor.DCore.Interop.Controller _controller = null;
		private bool _universeLoaded = false;
		private bool _autoLoad = false;
		private bool _disposed = false;
		private string licMsg = "missing license key for ";

		//--------------------------------------------------------------------------------
		// constructor
		//--------------------------------------------------------------------------------

		public DocClassifier()
		{
			try
			{
				// The constructor only traces load context. All real setup waits for Initialize or
				// LoadClassifier.
				trace(".ctor", "assembly={0} fullname={1}", this.GetType().Assembly.Location, this.GetType().Assembly.FullName);
				trace(".ctor", "AppDomain Name={0} Id={1} IsDefault={2} RelativeSearchPath={3} BaseDirectory={4}",
						AppDomain.CurrentDomain.FriendlyName, AppDomain.CurrentDomain.Id, AppDomain.CurrentDomain.IsDefaultAppDomain(),
						AppDomain.CurrentDomain.RelativeSearchPath, AppDomain.CurrentDomain.BaseDirectory);
				string bindir = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
				trace(".ctor", "bindir={0}", bindir);
			}
			catch(Exception x)
			{
				throw buildComException(".ctor", x);
			}
		}	// .ctor

		//--------------------------------------------------------------------------------
		// internals
		//--------------------------------------------------------------------------------

		private string _currentVersion = string.Empty;

		/// <summary>
		/// Classifies a page list (SuperDoc) which belongs to a document (file)
		/// The argument is an array or a single page of bytes. (just 1 parameter at one time)
		/// </summary>
		/// <param name="oSuperDoc">the superDoc of the document to be classified</param>
		/// <param name="docFreetext">byte array or null</param>
		/// <param name="byFingerprint">true if fingerprint mode, false if freetext mode</param>
		/// <returns>the class name for this document, an empty string if it was not classified</returns>
		private string classifySuperDocWrap(string csFunction, object oSuperDoc, object docFreetext,
				bool byFingerprint, out Zendelor.XClassify.CLIX.Config.MatchResult.MatchResult matchResult)
		{
			// Order matters: the disposed check, then the null check and unwrap, then the
			// auto-load, and only then the match. This way the universe is never loaded for an
			// argument that will be rejected anyway.
			checkDisposed(csFunction);
			trace(csFunction);

			if (oSuperDoc == null)
				throw new ArgumentNullException("superDoc");
			Zendelor.DCore.Interop.SuperDoc superDoc = unwrapSuperDoc(oSuperDoc);

			if (_autoLoad)
				autoLoadUniverse();

			// This also fires when Initialize ran without a controller in debug mode and no
			// LoadClassifier followed.
			if (!_universeLoaded)
				throw new InvalidOperationException("Uiniverse not loaded");

			string className = classifySuperDoc(superDoc, docFreetext, byFingerprint, out matchResult);

			return className;
		}   // classifySuperDocWrap

		/// <summary>
		/// Loads the universe configured for the current client/project.
		/// </summary>
		private void autoLoadUniverse()
		{
			try
			{
				logDebug("autoLoadUniverse", "");
				// The version key combines client name, client id and the project control version
				// as major_minor_revision. For example, "Acme 12_3_1_0". A change in any part
				// forces a reload.
				string expectedVersion = _controller.Config.ClientName + " " + _controller.Config.ClientId.ToString()
						+ "_" + _controller.Config.CID.Control.CurrentVersion.Major.ToString()
						+ "_" + _controller.Config.CID.Control.CurrentVersion.Minor.ToString()
						+ "_" + _controller.Config.CID.Control.CurrentVersion.Revision.ToString();

				// An already loaded universe is reused only while the key is unchanged. Otherwise
				// everything below is rebuilt.
				if (_universeLoaded)
				{
					// return if version (client I or project config version) is unchanged
					if (_currentVersion == expectedVersion)
						return;
					logDebug("autoLoadUniverse", "expected version " + expectedVersion + " current version " + _currentVersion);
				}
				else
				{
					logDebug("autoLoadUniverse", "expected version " + expectedVersion);
				}

				// The loaded flag is cleared before anything is disposed. If any step below
				// throws, classification calls fail with "not loaded" instead of using a
				// half-built root.
				_universeLoaded = false;

				// free previous stuff
				if (!string.IsNullOrEmpty(_currentVersion))
				{
					logDebug("autoLoadUniverse", "version mismatch, free loaded configuration " + _currentVersion);
				}

				if (_ddRoot != null)
				{
					trace("autoLoadUniverse", "dispose CLIX instance " + _currentVersion);
					_ddRoot.Dispose();
					_ddRoot = null;
				}

				// also catches license issue
				if (!Zendelor.Configuration.XClassify.Utilities.IsProjectInjected(_controller.Config.CID))
					throw new InvalidOperationException(
							"current client/project " + expectedVersion
							+ " doesn't contain XClassify configuration");

				// read the configuration wrapper of the classifying project
				logDebug("autoLoadUniverse", "try to load the XClassify configuration");
				object oCfgWrapped;

				// GetXConfigObject's result is cast here and again below. A wrong type surfaces as
				// the null message, not as the cast message.
				oCfgWrapped = _controller.Config.GetXConfigObject("Classify", 0) as Zendelor.Configuration.XClassify.ConfigRootWrapper;
				if (oCfgWrapped == null)
					throw new InvalidOperationException(
							"no XClassify configuration found for project " + expectedVersion);
				_cw = oCfgWrapped as Zendelor.Configuration.XClassify.ConfigRootWrapper;
				if (_cw == null)
					throw new InvalidCastException(
							"cast to ConfigRootWrapper failed for project " + expectedVersion);

				_ddRoot = _cw.ConfigRoot as Zendelor.Configuration.XClassify.DDRoot;
				if (_ddRoot == null)
					throw new InvalidCastException(
							"cast to ConfigRootWrapper failed for project " + expectedVersion);
				logDebug("autoLoadUniverse", "configuration " + _currentVersion + " loaded, UniverseName=" + _ddRoot.CLIX.UniverseName);

				// The database path is needed only when engine 5 has at least one xtoken.
				if (dbXtokenAvailable())
				{
					// DB access is supported only in basic model (server extension) (also no graphData engines supported)

					string dbpath = null;
					// The path is taken from the controller's CurrentDbPath property when that
					// feature is supported. The client parameter "DBPath" is the fallback.
					if (_controller.Config.SupportsFeature(Zendelor.DCore.Interop.ECoreFeature.cfCurrentDbPath))
						dbpath = _controller.ExtendedProperty["CurrentDbPath"] as string;

					if (String.IsNullOrEmpty(dbpath))
					{
						// read the path from client parameters
						dbpath = _controller.Config.GetClientParameter(_controller.Config.ClientId, "DBPath") as string;
					}

					if (String.IsNullOrEmpty(dbpath))
						throw new InvalidOperationException("master data path is not available");

					setCatDb2Path(dbpath);
				}

				if (!_ddRoot.CLIX.ReadyToMatch)
					throw new InvalidOperationException("universe is not trained: " + expectedVersion);
				setMatchCfg();

				// The version is recorded only after training and the match config are confirmed.
				// A failed load therefore never counts as current, and the next call retries.
				_currentVersion = expectedVersion;
				_universeLoaded = true;
			}
			catch (Exception x)
			{
				throw buildComException("autoLoadUniverse", x);
			}
		}   // autoLoadUniverse

		private bool dbXtokenAvailable()
		{
			Zendelor.XClassify.CLIX.XTokenServer xxs = _ddRoot.CLIX.XTokenServer;
			// Engine id 5 is checked before its xtoken list is read. An engine that is not listed
			// is never asked for its list.
			if (xxs.GetEngineIdList().Contains(5/*eT*/)
					&& xxs.GetXTokenIdList(5).Count > 0)
				return true;
			return false;
		}

		private void setCatDb2Path(string dbpath)
		{
			// for data xtokens we need to set the path to the catdb2 files database

			logDebug("setCatDb2Path", "some db-xtoken exist - set database path");
			logDebug("setCatDb2Path", "DBPATH: " + dbpath);

			// path to catdb2/master file set in the client properties
			if (!Path.IsPathRooted(dbpath))
				throw new InvalidOperationException("DBPATH must be a rooted path: " + dbpath);
			// check to the path is a folder or a file?
			if (!String.IsNullOrEmpty(Path.GetExtension(dbpath)))
				dbpath = Path.GetDirectoryName(dbpath);

			// catdb2/master specified - the catdb2 files are in the x4d_db folder
			string catdb2path = Path.Combine(dbpath, "x4d_db");

			logDebug("setCatDb2Path", "CATDB2 path: " + catdb2path);
			if (!Directory.Exists(catdb2path))
				throw new InvalidOperationException("missing CATDB2 path: " + catdb2path);

			_ddRoot.CLIX.SetDatabasePath(catdb2path);
		}   // setCatDb2Path

		private void setMatchCfg()
		{
			_matchCfg = _ddRoot.CLIX.MatchConfig;
			// If the universe stores no match config, the trained one is used. From here on
			// _matchCfg is never null for the match calls.
			if (_matchCfg == null)
			{
				logWarning("setMatchCfg", "MatchCfg is not set in the cfg stream, user trained cfg instead");
				_matchCfg = _ddRoot.CLIX.GetTrainedCfg();
			}

			// Only engines flagged Use are logged. The whole config is still passed to the
			// matchers.
			foreach (Zendelor.XClassify.CLIX.Config.MatchCfg.Classifier c in _matchCfg)
			{
				if (c.Use)
				{
					logDebug("setMatchCfg", "  engine " + c.Id + (String.IsNullOrEmpty(c.Engine) ? "" : " " + c.Engine));
				}
			}
		}

		/// <summary>
		/// Classifies a page list (SuperDoc) which belongs to a document (file)
		/// The page data is read from the pages or taken from the supplied document freetext.
		/// </summary>
		/// <param name="superDoc">the superDoc of the document to be classified</param>
		/// <param name="docFreetext">byte array of the document freetext or null</param>
		/// <returns>the class name for this document, an empty string if it was not classified</returns>
		private string classifySuperDoc(Zendelor.DCore.Interop.SuperDoc superDoc, object docFreetext,
				bool byFingerprint, out Zendelor.XClassify.CLIX.Config.MatchResult.MatchResult matchResult)
		{
			try
			{
				logDebug("classifySuperDoc", "DocId={0}", superDoc.Id);
				if (docFreetext == null)
				{
					string onFF = byFingerprint ? "FFingerprint" : "FFreeText";
					byte[][] btPageFreeTexts;

					// Level 0 is a single page, and level 1 is a document whose children are
					// pages. Any other level is rejected.
					if (superDoc.Level == 0)
					{
						// we have a page
						btPageFreeTexts = new byte[1][];
						Zendelor.DCore.Interop.SuperDoc page = superDoc;
						// The property size is checked before the value is read, so an absent
						// property is reported as empty instead of failing on a null value.
						if (page.UserPropertySize[onFF] < 1)
							throw new InvalidDataException(onFF + " on page Id=" + page.Id + " is empty");
						object oRaw = page.UserProperty[onFF];
						if (!oRaw.GetType().IsArray)
							throw new InvalidDataException("XClassify.DocClassifier.ClassifySuperDoc: " + onFF + " on page Id=" + page.Id + "  is not an array");
						// The value only has to be some array. One that is not a byte array
						// becomes null here, and the length check then fails with a
						// NullReferenceException, not the empty message.
						btPageFreeTexts[0] = oRaw as byte[];
						if (btPageFreeTexts[0].Length < 1)
							throw new InvalidDataException(onFF + " on page Id=" + page.Id + "  is empty");
					}
					else if (superDoc.Level == 1)
					{
						// we have a document - read the freetexts of all children
						int co = superDoc.Children.Count;

						// first count valid pages
						int cv = 0;
						// Pages are counted first so the array is sized exactly. Only children of
						// kind 0 that are not in state 6 are counted, and the same test must be
						// used in both loops, or pc will run past cv.
						for (int cc = 0; cc < co; cc++)
						{
							Zendelor.DCore.Interop.SuperDoc page = superDoc.Children[cc];

							if (page.Kind == 0/*dknPage*/ && (int)page.State != 6/*dstDeleted*/)
								cv++;
						}
						if(cv == 0)
							throw new InvalidDataException("only attachment or deleted pages found in the doc Id=" + superDoc.Id);

						// add data of all pages
						btPageFreeTexts = new byte[cv][];
						int pc = 0;
						for (int cc = 0; cc < co; cc++)
						{
							Zendelor.DCore.Interop.SuperDoc page = superDoc.Children[cc];

							if (page.Kind == 0/*dknPage*/ && (int)page.State != 6/*dstDeleted*/)
							{
								if (page.UserPropertySize[onFF] < 1)
									throw new InvalidDataException(onFF + " on page Id=" + page.Id + " is empty");
								object oRaw = page.UserProperty[onFF];
								if (!oRaw.GetType().IsArray)
									throw new InvalidDataException("XClassify.DocClassifier.ClassifySuperDoc: " + onFF + " on page Id=" + page.Id + "  is not an array");
								btPageFreeTexts[pc] = oRaw as byte[];
								if (btPageFreeTexts[pc].Length < 1)
									throw new InvalidDataException(onFF + " on page Id=" + page.Id + "  is empty");

								pc++;
							}
						}
					}
					else
						throw new InvalidDataException("Unexpected SuperDoc level " + superDoc.Level);

					// classify with help of Reco Engines in ddRoot
					if (byFingerprint)
						matchResult = _ddRoot.CLIX.MatchByFingerprints(btPageFreeTexts, _matchCfg, true);
					else
						matchResult = _ddRoot.CLIX.MatchByFreetext(btPageFreeTexts, _matchCfg, true);
				}
				else
				{
					// When a whole-document buffer is supplied, the superDoc's pages are not read
					// at all, and the superDoc is only used for its Id in the log.
					byte[] btDocFreetext = docFreetext as byte[];
					if (btDocFreetext == null) throw new ArgumentException("array of bytes expected", "bufDocFreetext");
					if (btDocFreetext.Length == 0) throw new ArgumentException("a non-empty array of bytes as result expected", "bufDocFreetext");

					// classify with help of Reco Engines in ddRoot
					matchResult =
							_ddRoot.CLIX.MatchByDocFreetext(btDocFreetext, _matchCfg, true);
				}

				// A negative class id means nothing matched, so an empty string is returned
				// instead of asking for a class name.
				string className = matchResult.ResultClassId >= 0 ? _ddRoot.CLIX.GetClassName(matchResult.ResultClassId) : string.Empty;

				logDebug("classifySuperDoc", "match result: " + className);

				return className;
			}
			catch (COMException cx)
			{
				throw buildComException("classifySuperDoc", cx);
			}
			catch (Exception x)
			{
				throw buildComException("classifySuperDoc", x);
			}
		}	// classifySuperDoc

		/// <summary>
		/// Classifies a document (file) united by pages but without superDoc
		/// The argument is an array of files names.
		/// </summary>
		/// <param name="oDataFiles">array of filenames of pages in the document</param>
		/// <param name="oMatchResult">array of match class and confidence</param>
		/// <returns>the class name for this document, an empty string if it was not classified</returns>
		private string classifyDocumentByFiles(string csFunction, object oDataFiles, bool byFingerpint, out object oMatchResult)
		{
			checkDisposed(csFunction);
			trace(csFunction, oDataFiles.GetType().ToString());
			// COM passes the file list as an object array. Elements that are not strings become
			// null, and opening them throws.
			if (!oDataFiles.GetType().IsArray)
				throw new InvalidDataException("array of filenames expected, got " + oDataFiles.GetType().ToString());

			object[] oArr = oDataFiles as object[];
			string[] saDataFiles = new string[oArr.Length];
			for (int ci = 0; ci < oArr.Length; ci++)
				saDataFiles[ci] = oArr[ci] as string;

			// Reading the files with fingerprint data
			byte[][] ptr = new byte[saDataFiles.Length][];		// the fingerprints of the pages
			for (int ci = 0; ci < saDataFiles.Length; ci++)
			{
				// Each file is read whole, and the position in the array is the page order. The
				// stream is not closed if Read throws.
				FileStream fs = new FileStream(saDataFiles[ci], FileMode.Open, FileAccess.Read);
				byte[] bt = new byte[fs.Length];
				// A file larger than int.MaxValue bytes cannot be read, because its length is cast
				// to int.
				fs.Read(bt, 0, (int)fs.Length);
				fs.Close();
				ptr[ci] = bt;
			}

			// classify with help of Reco Engines in ddRoot
			Zendelor.XClassify.CLIX.Config.MatchResult.MatchResult matchResult = byFingerpint ?
				_ddRoot.CLIX.MatchByFingerprints(ptr, _matchCfg, true) : _ddRoot.CLIX.MatchByFreetext(ptr, _matchCfg, true);

			string className = matchResult.ResultClassId >= 0 ? _ddRoot.CLIX.GetClassName(matchResult.ResultClassId) : string.Empty;

			trace("ClassifyDocumentByPages", "match result: " + className);

			oMatchResult = convertMatchResult(matchResult);

			return className;
		}	// ClassifyDocumentByPages

		/// <summary>
		/// Classifies a document (file) respectively page.
		/// The argument is an array of 0 or one bytes, dependent on how datafiles were combined
		/// by procInstanceCreateRecoInput the call of this function.
		/// </summary>
		/// <param name="docFreetext">an array of one byte built by procInstanceCreateRecoInput</param>
		/// <returns>the class name for this document resp. page, an empty string if it was not classified</returns>
		private string classifyDocumentByDocResult(string csFunction, object docFreetext, bool byFingerpint, out object oMatchResult)
		{
			checkDisposed(csFunction);
			trace(csFunction, docFreetext.GetType().ToString());

			byte[] btDocFreetext = docFreetext as byte[];
			if (btDocFreetext == null) throw new ArgumentException("array of bytes expected", "bufDocFreetext");
			if (btDocFreetext.Length == 0) throw new ArgumentException("a non-empty array of bytes as result expected", "bufDocFreetext");

			// classify with help of Reco Engines in ddRoot
			Zendelor.XClassify.CLIX.Config.MatchResult.MatchResult matchResult =
					_ddRoot.CLIX.MatchByDocFreetext(btDocFreetext, _matchCfg, true);

			string className = matchResult.ResultClassId >= 0 ? _ddRoot.CLIX.GetClassName(matchResult.ResultClassId) : string.Empty;

			trace("ClassifyDocumentByPages", "match result: " + className);

			oMatchResult = convertMatchResult(matchResult);

			return className;
		}	// ClassifyDocumentByDocResult

		// utility methods

		private object convertMatchResult(Zendelor.XClassify.CLIX.Config.MatchResult.MatchResult matchResult)
		{
			// convert to COM array of 'MatchItem' objects
			List<MatchItem> alintf = new List<MatchItem>();
			// The voter's combined results come first, labelled "Voter". Each engine's own results
			// follow under that engine's name.
			foreach (Zendelor.XClassify.CLIX.Config.MatchResult.MatchItem m in matchResult.MatchItemCollection)
				alintf.Add(new MatchItem("Voter", _ddRoot.CLIX.GetClassName(m.ClassId), m.Conf));

			foreach (Zendelor.XClassify.CLIX.Config.MatchResult.Classifier cl in matchResult.ClassifierCollection)
			{
				string en = _ddRoot.CLIX.GetEngineName(cl.Id);
				foreach (Zendelor.XClassify.CLIX.Config.MatchResult.MatchItem mi in cl.MatchItemCollection)
					alintf.Add(new MatchItem(en, _ddRoot.CLIX.GetClassName(mi.ClassId), mi.Conf));
			}

			// An empty result is returned as null, not as an empty array, so COM callers must test
			// for null.
			if (alintf.Count > 0)
			{
				object[] result = new object[alintf.Count];
				for (int ci = 0; ci < alintf.Count; ci++)
					result[ci] = alintf[ci];
				return result;
			}

			return null;
		}	// convertMatchResult

		/// <summary>
		/// Initialize the DocClassifier with an object for getting some capability data.
		/// </summary>
		/// <param name="oController">an object with XDCore.Controller interfaces</param>
		public void Initialize(object oController)
		{
			// The public members forward to the explicit IDocClassifier implementations, so both
			// COM and .NET callers run the same code.
			trace("Initialize");
			((IDocClassifier)this).Initialize(oController);
		}	// Initialize

		/// <summary>
		/// Loads the classifier that reconizes a document type in a specific universe
		/// </summary>
		/// <param name="universePath">the path to a classifying structure (also called universe)</param>
		public void LoadClassifier(string universePath)
		{
			((IDocClassifier)this).LoadClassifier(universePath);
		}	// LoadClassifier

		/// <summary>
		/// Let the Match Configuration be read from a file - intended for testing
		/// </summary>
		/// <param name="matchCfgFile">filename for match configuration</param>
		public void SetMatchConfig(string matchCfgFile)
		{
			((IDocClassifier)this).SetMatchConfig(matchCfgFile);
		}	// SetMatchConfig

		/// <summary>
		/// Classifies a document given by the files holding the freetexts of its pages
		/// </summary>
		/// <param name="oPageFreeTexts">array of filenames of the page freetexts</param>
		/// <returns>the class name for this document, an empty string if it was not classified</returns>
		public string ClassifyDocumentByPageFreetext(object oPageFreeTexts)
		{
			try
			{
				object oMatchResult = null;
				string className = classifyDocumentByFiles("ClassifyDocumentByPageFreetext", oPageFreeTexts,
                        false /*byFingerpint*/, out oMatchResult);
				return className;
			}
			catch (COMException cx)
			{
				throw buildComException("ClassifyDocumentByPageFreetext", cx);
			}
			catch (Exception x)
			{
				throw buildComException("ClassifyDocumentByPageFreetext", x);
			}
		}	// ClassifyDocumentByPageFreetext

		/// <summary>
		/// provides the classification result with all details
		/// </summary>
		/// <param name="oPageFreeTexts">array of filenames of the page freetexts</param>
		public object ClassifyDocumentByPageFreetextEx(object oPageFreeTexts)
		{
			try
			{
				object oMatchResult = null;
				string className = classifyDocumentByFiles("ClassifyDocumentByPageFreetextEx", oPageFreeTexts,
                        false /*byFingerpint*/, out oMatchResult);
				return oMatchResult;
			}
			catch (COMException cx)
			{
				throw buildComException("ClassifyDocumentByPageFreetextEx", cx);
			}
			catch (Exception x)
			{
				throw buildComException("ClassifyDocumentByPageFreetextEx", x);
			}
		}	// ClassifyDocumentByPageFreetextEx

		/// <summary>
		/// Classify a doc as a whole (freetext is combined de facto on API Level) 
		/// </summary>
		/// <param name="bufDocFreetext"></param>
		/// <returns></returns>
		public string ClassifyDocumentByDocFreetext(object bufDocFreetext)
		{
			try
			{
				object oMatchResult = null;
				string className = classifyDocumentByDocResult("ClassifyDocumentByDocFreetext", bufDocFreetext,
						false /*byFingerpint*/, out oMatchResult);
				return className;
			}
			catch (COMException cx)
			{
				throw buildComException("ClassifyDocumentByDocFreetext", cx);
			}
			catch (Exception x)
			{
				throw buildComException("ClassifyDocumentByDocFreetext", x);
			}
		}	// ClassifyDocumentByDocFreetext

		/// <summary>
		/// Classify a doc as a whole (freetext is combined de facto on API Level) 
		/// provides the classification result with all details
		/// </summary>
		/// <param name="bufDocFreetext"></param>
		/// <returns></returns>
		public object ClassifyDocumentByDocFreetextEx(object bufDocFreetext)
		{
			try
			{
				object oMatchResult = null;
				string className = classifyDocumentByDocResult("ClassifyDocumentByDocFreetextEx", bufDocFreetext,
						false /*byFingerpint*/, out oMatchResult);
				return oMatchResult;
			}
			catch (COMException cx)
			{
				throw buildComException("ClassifyDocumentByDocFreetextEx", cx);
			}
			catch (Exception x)
			{
				throw buildComException("ClassifyDocumentByDocFreetextEx", x);
			}
		}	// ClassifyDocumentByDocFreetextEx

		/// <summary>
		/// Classifies a document given by the files holding the fingerprints of its pages
		/// </summary>
		/// <param name="oPageFingerprints">array of filenames of the page fingerprints</param>
		/// <returns>the class name for this document, an empty string if it was not classified</returns>
		public string ClassifyDocumentByPageFingerprint(object oPageFingerprints)
		{
			try
			{
				object oMatchResult = null;
				string className = classifyDocumentByFiles(
						"ClassifyDocumentByPageFingerprint", oPageFingerprints,
                        true /*byFingerpint*/, out oMatchResult);
				return className;
			}
			catch (COMException cx)
			{
				throw buildComException("ClassifyDocumentByPageFingerprint", cx);
			}
			catch (Exception x)
			{
				throw buildComException("ClassifyDocumentByPageFingerprint", x);
			}
		}	// ClassifyDocumentByPageFingerprint

		/// <summary>
		/// provides the classification result with all details
		/// </summary>
		/// <param name="oPageFingerprints">array of filenames of the page fingerprints</param>
		public object ClassifyDocumentByPageFingerprintEx(object oPageFingerprints)
		{
			try
			{
				object oMatchResult = null;
				string className = classifyDocumentByFiles(
						"ClassifyDocumentByPageFingerprintEx", oPageFingerprints,
                        true /*byFingerpint*/, out oMatchResult);
				return oMatchResult;
			}
			catch (COMException cx)
			{
				throw buildComException("ClassifyDocumentByPageFingerprintEx", cx);
			}
			catch (Exception x)
			{
				throw buildComException("ClassifyDocumentByPageFingerprintEx", x);
			}
		}	// ClassifyDocumentByPageFingerprintEx

		/// <summary>
		/// Classifies a single page given by its fingerprint file
		/// </summary>
		/// <param name="pageFingerprintFile">the fingerprint file of the page to be classified</param>
		/// <returns>the class name for this pageFingerprintFile, an empty string if it was not classified</returns>
		public string ClassifyDocumentByPageFingerprintTest(string pageFingerprintFile)
		{
			checkDisposed("ClassifyDocumentByPageFingerprintTest");
			trace("ClassifyDocumentByPageFingerprintTest", "file " + pageFingerprintFile);

			// This passes a plain string array, which matches the object[] cast in
			// classifyDocumentByFiles through array covariance.
			string className = ClassifyDocumentByPageFingerprint(new string[] { pageFingerprintFile });

			trace("ClassifyDocumentByPageFingerprintTest", "match result: " + className);
			return className;
		}	// ClassifyDocumentByPageFingerprintTest

		// SuperDoc

		/// <summary>
		/// Like ClassifyDocumentByPageFreetext but uses DCore SuperDocs
		/// </summary>
		/// <param name="oSuperDoc">the superDoc of the document to be classified</param>
		/// <returns>the class name for this superDoc, an empty string if it was not classified</returns>
		public string ClassifySuperDocByFreetext(object oSuperDoc)
		{
			logDebug("ClassifySuperDocByFreetext", "enter");
			return ((IDocClassifier)this).ClassifySuperDocByFreetext(oSuperDoc);
		}	// ClassifySuperDocByFreetext

		/// <summary>
		/// Like ClassifyDocumentByPageFreetextEx but uses DCore SuperDocs
		/// </summary>
		/// <param name="oSuperDoc">the superDoc of the document to be classified</param>
		/// <returns>MatchResult object with all data in .NET terms</returns>
		public object ClassifySuperDocByFreetextEx(object oSuperDoc)
		{
			logDebug("ClassifySuperDocByFreetextEx", "enter");
			return ((IDocClassifier)this).ClassifySuperDocByFreetextEx(oSuperDoc);
		}	// ClassifySuperDocByFreetextEx

		/// <summary>
		/// Classifies the whole document (superDoc)
		/// </summary>
		/// <param name="oSuperDoc">the superDoc to be classified</param>
		/// <returns>the class name for this document, an empty string if it was not classified</returns>
		public string ClassifySuperDocByDocFreetext(object oSuperDoc, object bufDocFreetext)
		{
			logDebug("ClassifySuperDocByDocFreetext", "enter");
			return ((IDocClassifier)this).ClassifySuperDocByDocFreetext(oSuperDoc, bufDocFreetext);
		}	// ClassifySuperDocByDocFreetext

		/// <summary>
		/// Classifies the whole document (superDoc)
		/// </summary>
		/// <param name="oSuperDoc">the superDoc to be classified</param>
		/// <returns>MatchResult object with all data in .NET terms</returns>
		public object ClassifySuperDocByDocFreetextEx(object oSuperDoc, object bufDocFreetext)
		{
			logDebug("ClassifySuperDocByFreetextEx", "enter");
			return ((IDocClassifier)this).ClassifySuperDocByDocFreetextEx(oSuperDoc, bufDocFreetext);
		}	// ClassifySuperDocByDocFreetextEx

		/// <summary>
		/// Like ClassifyDocumentByPageFingerprint but uses DCore SuperDocs
		/// </summary>
		/// <param name="oSuperDoc">the superDoc of the document to be classified</param>
		/// <returns>the class name for this superDoc, an empty string if it was not classified</returns>
		public string ClassifySuperDocByFingerprints(object oSuperDoc)
		{
			trace("ClassifySuperDocByFingerprints");
			return ((IDocClassifier)this).ClassifySuperDocByFingerprints(oSuperDoc);
		}	// ClassifySuperDocByFingerprints

		/// <summary>
		/// Like ClassifyDocumentByPageFingerprintEx but uses DCore SuperDocs
		/// </summary>
		/// <param name="oSuperDoc">the superDoc of the document to be classified</param>
		/// <returns>MatchResult object with all data in .NET terms</returns>
		public object ClassifySuperDocByFingerprintsEx(object oSuperDoc)
		{
			logDebug("ClassifySuperDocByFingerprintsEx", "enter");
			return ((IDocClassifier)this).ClassifySuperDocByFingerprintsEx(oSuperDoc);
		}	// ClassifySuperDocByFingerprintsEx

		/// <summary>
		/// In addition to the function code of marble's AnomalyDetect2;
		/// dump the PFTs into a file in the same way as the "createPatternsForReco" job does during reco control training,
		/// depending on wether an xconfig is present (normal job flow) or not (ad-hoc executed job).
		/// 
		/// Used by MarbleVS / VantagePoint
		/// </summary>
		/// <param name="oSuperDoc">the super-doc whose page's PFTs shall be concatenatet</param>
		/// <param name="outDftFile">the outfile for freetext concatenated pattern file (c.f. Solution-Finder/VantagePoint)</param>
		public void DumpDocumentFreeText(object oSuperDoc, string outDftFile)
		{
			((IDocClassifier)this).DumpDocumentFreeText(oSuperDoc, outDftFile);
		}	// DumpDocumentFreeText

		/// <summary>
		/// XClassify indicator supporting 'soft cancel'
		/// </summary>
		public bool XClassifyCfgAvailable
		{
			get
			{
				return ((IDocClassifier)this).XClassifyCfgAvailable;
			}
		}	// XClassifyCfgAvailable


		private Zendelor.DCore.Interop.SuperDoc unwrapSuperDoc(object oSuperDoc)
		{
			if (oSuperDoc == null)
				throw new COMException("null SuperDoc object passed in");

			if (oSuperDoc is Zendelor.DCore.Interop.SuperDoc)
				return (Zendelor.DCore.Interop.SuperDoc)oSuperDoc;

			// The result of this cast is used only to decide whether to trace. The reflection
			// probe below runs for every type that is not already an interop SuperDoc.
			Zendelor.AddIn.DCore.SuperDoc wSuperDoc = null;
			if ((wSuperDoc = oSuperDoc as Zendelor.AddIn.DCore.SuperDoc) == null)
				trace("unwrapSuperDoc", "unknown typ - try to handle as a wrapped DCore SuperDoc");

			FieldInfo field = oSuperDoc.GetType().GetField("m_InternalCOMObject",
					BindingFlags.NonPublic | BindingFlags.Instance);
			if (field != null)
			{
				object wrapped = field.GetValue(oSuperDoc);
				if (wrapped == null)
					throw new COMException("could not access wrapper's internal DCore SuperDoc field");
				Zendelor.DCore.Interop.SuperDoc superDoc;
				if ((superDoc = wrapped as Zendelor.DCore.Interop.SuperDoc) != null)
					return superDoc;
			}

			trace("unwrapSuperDoc", "unknown typ " + oSuperDoc.GetType().ToString());
			throw new COMException("unknown type passed in as SuperDoc object: " + oSuperDoc.GetType().ToString());
		}	// unwrapSuperDoc

		/// <summary>
		/// Initialize the DocClassifier with an object for getting some capability data.
		/// </summary>
		/// <param name="oController">an object with XDCore.Controller interfaces</param>
		void IDocClassifier.Initialize(object oController)
		{
			trace("IDocClassifier.Initialize");
			try
			{
				checkDisposed("IDocClassifier.Initialize");
				// Auto-loading is reset first, so a failed re-initialization never keeps
				// auto-loading the universe of an earlier controller.
				_autoLoad = false;

				if (oController == null)
				{
					// when initializing during debug nothing is expected - via Tester.exe
					if (_debugMode)
						trace("IDocClassifier.Initialize", "parameter oController is null");
					else
						throw new COMException("parameter oController is null");
				}
				else
				{
					trace("IDocClassifier.Initialize", "oController is " + oController.GetType().AssemblyQualifiedName);
					trace("IDocClassifier.Initialize", "compiled for " + typeof(Zendelor.DCore.Interop.Controller).AssemblyQualifiedName);
					Zendelor.DCore.Interop.Controller ctr = null;
					Zendelor.AddIn.DCore.Controller wCtr = null;
					// The controller arrives either as the interop object itself or wrapped. A
					// wrapper holds the interop object in the private field m_InternalCOMObject,
					// which is read by reflection. Renaming that field in the wrapper breaks both
					// this path and unwrapSuperDoc.
					if ((wCtr = oController as Zendelor.AddIn.DCore.Controller) != null)
					{
						trace("IDocClassifier.Initialize", "wrapped DCore Controller passed in");
						FieldInfo field = wCtr.GetType().GetField("m_InternalCOMObject",
								BindingFlags.NonPublic | BindingFlags.Instance);
						if (field == null)
							throw new COMException("could not find wrapper's internal DCore Controller field");
						object wrapped = field.GetValue(wCtr);
						if (wrapped == null)
							throw new COMException("could not access wrapper's internal DCore Controller field");
						ctr = wrapped as Zendelor.DCore.Interop.Controller;
					}
					else if (oController is Zendelor.DCore.Interop.Controller)
						ctr = oController as Zendelor.DCore.Interop.Controller;
					else
					{
						trace("IDocClassifier.Initialize", "unknown typ - try to handle as a wrapped DCore Controller");
						// Unknown types are still probed for the same private field. If the field
						// is absent, ctr stays null and the check below rejects the object.
						FieldInfo field = oController.GetType().GetField("m_InternalCOMObject",
								BindingFlags.NonPublic | BindingFlags.Instance);
						if (field != null)
						{
							object wrapped = field.GetValue(oController);
							if (wrapped == null)
								throw new COMException("could not access wrapper's internal DCore Controller field");
							ctr = wrapped as Zendelor.DCore.Interop.Controller;
						}
					}
					if (ctr == null)
						throw new COMException("unknown type of oController: " + oController.GetType().ToString());

					if (ctr.Connector == null)
					{
						// when initializing during debug nothing is expected - via Tester.exe
						if (_debugMode)
							trace("IDocClassifier.Initialize", "Controller is in a non-connected state");
						else
							throw new COMException("Controller is in a non-connected state");
					}
					else
					{
						trace("IDocClassifier.Initialize", "App.Name={0} App.Role={1}", ctr.Name, ctr.ComponentRole);
						logDebug("IDocClassifier.Initialize", "init");
						if (!ctr.Config.SupportsFeature(Zendelor.DCore.Interop.ECoreFeature.cfConfigurationAccess))
							throw new COMException("DCore doesn't support 'XConfig' feature");

						// read XClassify 'userTable's and check "license entries" for modules delivered exclusivly
						readUserTables(ctr);

						// _controller and _autoLoad are set only after the licence check passes.
						// Every failure above therefore leaves the instance with no controller and
						// auto-loading off.
						_autoLoad = true;
						_controller = ctr;
					}
				}
				trace("Initialize", "OK");
			}
			catch (Exception x)
			{
				throw buildComException("IDocClassifier.Initialize", x);
			}
		}   // Initialize

		private void readUserTables(Zendelor.DCore.Interop.Controller ctr)
		{
			trace("readUserTables");

			bool EngineLicensed = false;
			int connHandle = (int)ctr.ExtendedProperty["ConnectionHandle"];
			// The key string is the connection handle followed by the lower-cased computer name,
			// and it is reversed below. So a licence value read on one host under one connection
			// does not match on another.
			string strVal = connHandle.ToString() + SystemInformation.ComputerName.ToLower();
			string reverseStr = string.Empty;
			for (int i = strVal.Length - 1; i >= 0; i--)
				reverseStr += strVal[i];

			// license entries
			string luVal = "XClassifyEngine";
			// licMsg is a field and grows on every call. Calling Initialize twice on one instance
			// appends the engine name a second time.
			licMsg += luVal;
			// The value name is set through ExtendedProperty before "GetLcValue" is read, so these
			// two lines must stay in this order.
			ctr.ExtendedProperty["SetLcValueName"] = luVal;
			object oUTdata = ctr.ExtendedProperty["GetLcValue"];
			// A null or non-array value leaves EngineLicensed false, so a missing licence entry
			// ends in the same exception as a wrong one.
			if (oUTdata != null && oUTdata.GetType().IsArray)
			{
				byte[] btUTval = (byte[])oUTdata;
				string leText = TIFF.GetPageGeom(reverseStr, btUTval, false);
				// The decoded licence text is trimmed at both ends by lengths derived from the
				// connection handle. For handle 10, the first 10 % 7 + 7 = 10 characters are
				// dropped, then the last (10 + 4) % 7 + 7 = 7 characters. The licence counts only
				// if exactly "1" remains.
				leText = leText.Substring(connHandle % 7 + 7); leText = leText.Substring(0, leText.Length - ((connHandle + 4) % 7 + 7));
				EngineLicensed = (leText == "1");
			}

			// The error is logged through the controller before throwing, because _controller is
			// not assigned yet and logDebug would only trace.
			if (!EngineLicensed)
			{
				// report exclusive license flags
				ctr.LogMessage(Zendelor.DCore.Interop.ELogMsgSource.lmsComponent,
						Zendelor.DCore.Interop.ELogMsgCategory.lmcError, "XClassify.DocClassifier", "Initialize", licMsg, null);
				// raise an exception
				throw new COMException(licMsg, -2147220199);
			}
		}   // readUserTables

		/// <summary>
		/// Loads the classifier that reconizes a document type in a specific universe
		/// </summary>
		/// <param name="universePath">the path to a classifying structure (called universe)</param>
		void IDocClassifier.LoadClassifier(string universePath)
		{
			try
			{
				checkDisposed("LoadClassifier");

				trace("LoadClassifier", "universePath={0}", universePath);
				_universeLoaded = false;

				// disable autoLoad if controller was set - override custom Capabilities and DB config
				if (_controller != null)
				{
					logWarning("LoadClassifier", "warning: controller was set, but the universe is loaded from file  {0}", universePath);
					_autoLoad = false;
				}

				trace("LoadClassifier", "initialize storageManager");
				Zendelor.Configuration.Framework.IStorageManager storageManager =
						new Zendelor.Configuration.XClassify.CManager();
				storageManager.OpenStorage("XFS");

				// The storage is opened before the directory is checked, and an error here skips
				// the Dispose at the end of the method.
				if (!Directory.Exists(universePath))
				{
					string msg = "Universe missing: " + universePath;
					logError("LoadClassifier", "ERROR: {0}", msg);
					throw new DirectoryNotFoundException(msg);
				}

				// setRepositoryRoot of storageManager (XFS)
				storageManager.SetRepositoryRoot(universePath);
				trace("LoadClassifier", "load universe");

				// Any previously loaded _ddRoot is overwritten without being disposed.
				_ddRoot = new Zendelor.Configuration.XClassify.DDRoot(universePath, storageManager);
				trace("LoadClassifier", "universe loaded");
				if (dbXtokenAvailable())
				{
					string dbpath = Path.GetDirectoryName(universePath);
					setCatDb2Path(dbpath);
				}

				if (!_ddRoot.CLIX.ReadyToMatch)
					throw new InvalidOperationException("universe is not trained: " + universePath);
				setMatchCfg();

				((IDisposable)storageManager).Dispose();
				trace("LoadClassifier", "storageManager disposed");

				// _currentVersion stays unchanged, so the version check in autoLoadUniverse does
				// not cover a universe loaded from a path.
				_universeLoaded = true;
			}
			catch (Exception x)
			{
				throw buildComException("LoadClassifier", x);
			}

		}	// LoadClassifier

		/// <summary>
		/// Let the Match Configuration be read from a file for testing purposes
		/// </summary>
		/// <param name="matchCfgFile">filename for match configuration</param>
		void IDocClassifier.SetMatchConfig(string matchCfgFile)
		{
			try
			{
				checkDisposed("SetMatchConfig");
				trace("SetMatchConfig", matchCfgFile);

				// now obsolete: we rely soley on user trained cfg or user trained MatchCfg
				throw new InvalidOperationException("DocClassifier.SetMatchConfig not supported anymore");
			}
			catch (Exception x)
			{
				throw buildComException("SetMatchConfig", x);
			}

		}	// SetMatchConfig

		/// <summary>
		/// Classifies a page list (SuperDoc) which belongs to a document (single page)
		/// The page gets the freetext from the supplied property
		/// </summary>
		/// <param name="oSuperDoc">the superDoc of the document</param>
		/// <returns>the class name for this document, an empty string if it was not classified</returns>
		string IDocClassifier.ClassifySuperDocByFreetext(object oSuperDoc)
		{
			try
			{
				Zendelor.XClassify.CLIX.Config.MatchResult.MatchResult matchResult = null;
				string className = classifySuperDocWrap("IDocClassifier.ClassifySuperDocByFreetext", oSuperDoc,
						null, false /*byFingerprint*/, out matchResult);
				return className;
			}
			catch (COMException cx)
			{
				throw buildComException("IDocClassifier.ClassifySuperDocByFreetext", cx);
			}
			catch (Exception x)
			{
				throw buildComException("IDocClassifier.ClassifySuperDocByFreetext", x);
			}
		}	// ClassifySuperDocByFreetext

		/// <summary>
		/// Like ClassifyDocumentByPageFreetext but uses DCore SuperDocs
		/// </summary>
		/// <param name="oSuperDoc">the superDoc of the document to be classified</param>
		/// <returns>MatchResult object with all data in .NET terms</returns>
		object IDocClassifier.ClassifySuperDocByFreetextEx(object oSuperDoc)
		{
			try
			{
				Zendelor.XClassify.CLIX.Config.MatchResult.MatchResult matchResult = null;
				classifySuperDocWrap("IDocClassifier.ClassifySuperDocByFreetextEx", oSuperDoc,
						null, false /*byFingerprint*/, out matchResult);
				return convertMatchResult(matchResult);
			}
			catch (COMException cx)
			{
				throw buildComException("IDocClassifier.ClassifySuperDocByFreetextEx", cx);
			}
			catch (Exception x)
			{
				throw buildComException("IDocClassifier.ClassifySuperDocByFreetextEx", x);
			}
		}	// ClassifySuperDocByFreetextEx

		/// <summary>
		/// Classifies the whole document (superDoc)
		/// </summary>
		/// <param name="oSuperDoc">the superDoc to be classified</param>
		/// <returns>the class name for this superDoc, an empty string if it was not classified</returns>
		string IDocClassifier.ClassifySuperDocByFingerprints(object oSuperDoc)
		{
			try
			{
				Zendelor.XClassify.CLIX.Config.MatchResult.MatchResult matchResult = null;
				string className = classifySuperDocWrap("IDocClassifier.ClassifySuperDocByFingerprints", oSuperDoc,
						null, true /*byFingerprint*/, out matchResult);
				return className;
			}
			catch (COMException cx)
			{
				throw buildComException("IDocClassifier.ClassifySuperDocByFingerprints", cx);
			}
			catch (Exception x)
			{
				throw buildComException("IDocClassifier.ClassifySuperDocByFingerprints", x);
			}
		}	// ClassifySuperDocByFingerprints

		/// <summary>
		/// Classifies the whole document (superDoc)
		/// </summary>
		/// <param name="oSuperDoc">the superDoc to be classified</param>
		/// <returns>the class name for this superDoc, an empty string if it was not classified</returns>
		string IDocClassifier.ClassifySuperDocByDocFreetext(object oSuperDoc, object bufFreeText)
		{
			try
			{
				Zendelor.XClassify.CLIX.Config.MatchResult.MatchResult matchResult = null;
				string className = classifySuperDocWrap("IDocClassifier.ClassifyDocumentByFreetext", oSuperDoc,
						bufFreeText, false /*byFingerprint*/, out matchResult);
				return className;
			}
			catch (COMException cx)
			{
				throw buildComException("IDocClassifier.ClassifyDocumentByFreetext", cx);
			}
			catch (Exception x)
			{
				throw buildComException("IDocClassifier.ClassifyDocumentByFreetext", x);
			}
		}	// ClassifySuperDocByDocFreetext

		/// <summary>
		/// Classifies the whole document (superDoc)
		/// </summary>
		/// <param name="oSuperDoc">the superDoc to be classified</param>
		/// <returns>MatchResult object with all data in .NET terms</returns>
		object IDocClassifier.ClassifySuperDocByDocFreetextEx(object oSuperDoc, object bufFreeText)
		{
			try
			{
				Zendelor.XClassify.CLIX.Config.MatchResult.MatchResult matchResult = null;
				classifySuperDocWrap("IDocClassifier.ClassifyDocumentByFreetextEx", oSuperDoc,
						bufFreeText, false /*byFingerprint*/, out matchResult);
				return convertMatchResult(matchResult);
			}
			catch (COMException cx)
			{
				throw buildComException("IDocClassifier.ClassifyDocumentByFreetextEx", cx);
			}
			catch (Exception x)
			{
				throw buildComException("IDocClassifier.ClassifyDocumentByFreetextEx", x);
			}
		}   // ClassifySuperDocByDocFreetextEx

		/// <summary>
		/// Classifies the whole document (superDoc)
		/// </summary>
		/// <param name="oSuperDoc">the superDoc to be classified</param>
		/// <returns>MatchResult object with all data in .NET terms</returns>
		object IDocClassifier.ClassifySuperDocByFingerprintsEx(object oSuperDoc)
		{
			try
			{
				Zendelor.XClassify.CLIX.Config.MatchResult.MatchResult matchResult = null;
				classifySuperDocWrap("IDocClassifier.ClassifySuperDocByFingerprintsEx", oSuperDoc,
						null, true /*byFingerprint*/, out matchResult);
				return convertMatchResult(matchResult);
			}
			catch (COMException cx)
			{
				throw buildComException("IDocClassifier.ClassifySuperDocByFingerprintsEx", cx);
			}
			catch (Exception x)
			{
				throw buildComException("IDocClassifier.ClassifySuperDocByFingerprintsEx", x);
			}
		}	// ClassifySuperDocByFingerprintsEx

		/// <summary>
		/// In addition to the function code of marble's AnomalyDetect2;
		/// dump the PFTs into a file in the same way as the "createPatternsForReco" job does during reco control training,
		/// depending on wether an xconfig is present (normal job flow) or not (ad-hoc executed job).
		/// 
		/// Used by MarbleVS / VantagePoint
		/// </summary>
		/// <param name="oSuperDoc">the super-doc whose page's PFTs shall be concatenatet</param>
		/// <param name="outDftFile">the outfile for freetext concatenated pattern file (c.f. Solution-Finder/VantagePoint)</param>
		void IDocClassifier.DumpDocumentFreeText(object oSuperDoc, string outDftFile)
		{
			try
			{
				checkDisposed("XClassify.DocClassifier.ClassifySuperDoc");

				if (oSuperDoc == null)
					throw new ArgumentNullException("superDoc", "XClassify.DocClassifier.ClassifySuperDoc");
				Zendelor.DCore.Interop.SuperDoc superDoc = unwrapSuperDoc(oSuperDoc);

				trace("XClassify.DocClassifier.ClassifySuperDoc", "DocId={0} outDftFile={1}",
						superDoc.Id, outDftFile);

				byte[][] btPageFreeTexts;

				// count valid pages
				int co = superDoc.Children.Count;
				int cv = 0;
				for (int cc = 0; cc < co; cc++)
				{
					Zendelor.DCore.Interop.SuperDoc page = superDoc.Children[cc];

					// Unlike classification, this counts every page of kind 0 and ignores the
					// deleted state, so deleted pages are dumped too.
					if (page.Kind == 0/*dknPage*/)
						cv++;
				}
				if (cv == 0)
					throw new InvalidDataException("only attachment pages found in the doc Id=" + superDoc.Id);

				// collect the PFTs of valid pages
				btPageFreeTexts = new byte[cv][];
				int pc = 0;
				for (int cc = 0; cc < co; cc++)
				{
					Zendelor.DCore.Interop.SuperDoc page = superDoc.Children[cc];

					if (page.Kind == 0/*dknPage*/)
					{
						if (page.UserPropertySize["FFreeText"] < 1)
							throw new InvalidDataException("XClassify.DocClassifier.ClassifySuperDoc: page freetext on page Id=" + page.Id + " is empty");
						object oRaw = page.UserProperty["FFreeText"];
						if (!oRaw.GetType().IsArray)
							throw new InvalidDataException("XClassify.DocClassifier.ClassifySuperDoc: page freetext property on page Id=" + page.Id + "  is not an array");
						btPageFreeTexts[pc] = oRaw as byte[];
						if (btPageFreeTexts[pc].Length < 1)
							throw new InvalidDataException("XClassify.DocClassifier.ClassifySuperDoc: page freetext property on page Id=" + page.Id + "  is empty");

						pc++;
					}
				}


				// dft/pft dump file must not exist
				if (System.IO.File.Exists(outDftFile))
				{
					trace("XClassify.DocClassifier.ClassifySuperDoc", "purge existing outDftFile={0}", outDftFile);
					System.IO.File.Delete(outDftFile);
				}

				Zendelor.XClassify.CLIX.RecoEngine.Pft2DftFile(
						btPageFreeTexts,
						outDftFile);

			}
			catch (COMException cx)
			{
				throw buildComException("XClassify.DocClassifier.ClassifySuperDoc", cx);
			}
			catch (Exception x)
			{
				throw buildComException("XClassify.DocClassifier.ClassifySuperDoc", x);
			}
		}	// DumpDocumentFreeText

		bool IDocClassifier.XClassifyCfgAvailable
		{
			get
			{
				// The checks short-circuit: with no controller or no CID this returns false
				// instead of throwing. That is what lets callers cancel softly.
				return _controller != null
						&& _controller.Config.CID != null
						&& Zendelor.Configuration.XClassify.Utilities.IsProjectInjected(_controller.Config.CID);
			}
		}	// XClassifyCfgAvailable

		/// <summary>
		/// instances of deriving types mostly are also wrapped by a VB class
		/// to make VB happy from within DCore.
		/// 
		/// Such classes usually use the CustomMarshaller of the C# wrapper class
		/// bctx to lifetime-manage wrapped com objects.
		/// 
		/// If we wrap an instance of an IDisposable implementing class which
		/// internally references further wrapped objects (c.f. XFS classes)
		/// we need a special .Dispose() function vor VB to be called.
		/// 
		/// Otherwise those referenced objects will not get disposed fom
		/// VB namespace - C# will not .Dispose() them, because such wrapper
		/// will never know about being a "root" in referenve counting!
		/// 
		/// Such .Dispose() functions could be added as inherited or as
		/// C# seemed to do seamlessly, as a new "header" definition.
		/// 
		///   http://msdn.microsoft.com/de-de/library/8bs2ecf4(v=vs.80).aspx 
		/// </summary>
		public void Dispose()
		{
			trace("Dispose", "ext");
			Dispose(true);
			// Finalization is suppressed because Dispose already ran clean(). A second clean()
			// from the finalizer would only force another GC.
			GC.SuppressFinalize(this);	// enable custom wrapper classes to handle disposing in GC finalize
		}   // Dispose

		/// <summary>
		/// .Dispose() pattern for reentrant code with possibility of subclassing.
		/// 
		/// The actual cleaning code goes into .clean() - which mimics .Dispose() wider,
		/// if to be used on temporary acquisitions like managers.
		/// </summary>
		/// <param name="disposing"></param>
		private void Dispose(bool disposing)
		{
			// Dispose(false) runs on the finalizer thread, so only OutputDebugString is used
			// there, never Trace listeners or the controller.
			safeTrace("Dispose", "internal");

			// Check to see if Dispose has already been called.
			if (_disposed)
			{
				return;
			}

			// just for final cleaning
			_disposed = true;

			clean();
		}   // Dispose

		/// <summary>
		/// .clean() aka: .Dispose()
		/// 
		/// Also called explicitly on termination/initializaton-error
		/// </summary>
		private void clean()
		{
			safeTrace("clean");
			// Objects are released in this order: reco engine, CLIX root, then config wrapper. The
			// root taken from the wrapper is released before the wrapper itself.
			if (_recoEngine != null)
			{
				safeTrace("Dispose", "dispose reco engine");
				_recoEngine.Dispose();		// see helper in AnomalyDetect2.vb
				_recoEngine = null;
			}

			if (_ddRoot != null)
			{
				safeTrace("Dispose", "dispose CLIX");
				_ddRoot.Dispose();
				_ddRoot = null;
			}

			if (_cw != null)
			{
				safeTrace("Dispose", "dispose ConfigRootWrapper");
				((IDisposable)_cw).Dispose();
				_cw = null;
			}

			if (_controller != null)
			{
				safeTrace("Dispose", "free XDCore.Controller");
				// The controller is only dropped, not disposed, because it belongs to the host.
				_controller = null;
			}

			// The collect and wait run twice, so that objects released by the first round of
			// finalizers are collected as well.
			safeTrace("Dispose", "force GC");
			GC.Collect();
			GC.WaitForPendingFinalizers();
			GC.Collect();
			GC.WaitForPendingFinalizers();
			safeTrace("Dispose", "GC finished");
		}   // clean

		/// <summary>
		/// Final cleaning (also on COMserver exit)
		/// </summary>
		~DocClassifier()
		{
			safeTrace("~DocClassifier");
			// A finalizer must not let an exception escape, so any error is only traced.
			try
			{
				if (!_disposed)
					Dispose(false);
			}
			catch (Exception x)
			{
				safeTrace("~DocClassifier", x.ToString());
			}
		}   // ~ctor/Finalizer



		void Zendelor.XClassify.Interface.IClassifier.Initialize(object oController)
		{
			Initialize(oController);
		}

		void Zendelor.XClassify.Interface.IClassifier.LoadClassifier(string universePath)
		{
			LoadClassifier(universePath); // - via IDocClassifier
		}

		ReadOnlyCollection<string> Zendelor.XClassify.Interface.IClassifier.GetClassList()
		{
			// If auto-load is off and nothing was loaded, _ddRoot is null and this throws.
			if (_autoLoad)
				autoLoadUniverse();

			List<string> lstClasses = new List<string>();
			foreach (int clsId in _ddRoot.CLIX.GetClassIdList())
			{
				lstClasses.Add(_ddRoot.CLIX.GetClassName(clsId));
			}

			return new ReadOnlyCollection<string>(lstClasses);
		}   // Zendelor.XClassify.Interface.IClassifier.GetClassList

		string Zendelor.XClassify.Interface.IClassifier.ClassifySuperDocByFingerprints(object oSuperDoc)
		{
			return ((IDocClassifier)this).ClassifySuperDocByFingerprints(oSuperDoc);
		}   // Zendelor.XClassify.Interface.IClassifier.ClassifySuperDocByFingerprints

		string Zendelor.XClassify.Interface.IClassifier.ClassifySuperDocByFreetext(object oSuperDoc)
		{
			return ((IDocClassifier)this).ClassifySuperDocByFreetext(oSuperDoc);
		}   // Zendelor.XClassify.Interface.IClassifier.ClassifySuperDocByFreetext

		// supports Zendelor.XClassify.Interface.IClassifier
		ReadOnlyCollection<Zendelor.XClassify.Interface.IMatchItem> Zendelor.XClassify.Interface.IClassifier.ClassifySuperDocByFingerprintsEx(object oSuperDoc)
		{
			// Only COMException is caught and rethrown unchanged. Other exceptions also pass
			// through untouched, because this interface is called in-process.
			try
			{
				Zendelor.XClassify.CLIX.Config.MatchResult.MatchResult matchResult = null;
				classifySuperDocWrap("IInternalClassifier.ClassifySuperDocByFingerprintsEx", oSuperDoc,
						null, true /*byFingerprint*/, out matchResult);
				return convertMatchResult2(matchResult);
			}
			catch (COMException cx)
			{
				safeTraceException("IInternalClassifier.ClassifySuperDocByFingerprintsEx", cx);
				throw;
			}
		}	// ClassifySuperDocByFingerprintsEx

		// supports Zendelor.XClassify.Interface.IClassifier
		ReadOnlyCollection<Zendelor.XClassify.Interface.IMatchItem> Zendelor.XClassify.Interface.IClassifier.ClassifySuperDocByFreetextEx(object oSuperDoc)
		{
			try
			{
				Zendelor.XClassify.CLIX.Config.MatchResult.MatchResult matchResult = null;
				classifySuperDocWrap("IInternalClassifier.ClassifySuperDocByFreetextEx", oSuperDoc,
						null, false /*byFingerprint*/, out matchResult);
				return convertMatchResult2(matchResult);
			}
			catch (COMException cx)
			{
				safeTraceException("IInternalClassifier.ClassifySuperDocByFreetextEx", cx);
				throw;
			}
		}	// ClassifySuperDocByFreetextEx

		// supports Zendelor.XClassify.Interface.IClassifier

		private ReadOnlyCollection<Zendelor.XClassify.Interface.IMatchItem> convertMatchResult2(Zendelor.XClassify.CLIX.Config.MatchResult.MatchResult matchResult)
		{
			// create interface object right of the bat in CLIX
			List<Zendelor.XClassify.Interface.IMatchItem> alintf = new List<Zendelor.XClassify.Interface.IMatchItem>(matchResult.MatchItemCollection.Count);
			// Unlike convertMatchResult, this version returns an empty collection, never null.
			foreach (Zendelor.XClassify.CLIX.Config.MatchResult.MatchItem m in matchResult.MatchItemCollection)
				alintf.Add(new MatchItemVSTA("Voter", _ddRoot.CLIX.GetClassName(m.ClassId), m.Conf));

			foreach (Zendelor.XClassify.CLIX.Config.MatchResult.Classifier cl in matchResult.ClassifierCollection)
			{
				string en = _ddRoot.CLIX.GetEngineName(cl.Id);
				foreach (Zendelor.XClassify.CLIX.Config.MatchResult.MatchItem mi in cl.MatchItemCollection)
					alintf.Add(new MatchItemVSTA(en, _ddRoot.CLIX.GetClassName(mi.ClassId), mi.Conf));
			}

			return new ReadOnlyCollection<Zendelor.XClassify.Interface.IMatchItem>(alintf);
		}	// convertMatchResult2
	}	// class DocClassifier
}	// namespace Zendelor.XClassify.DocClassifier
