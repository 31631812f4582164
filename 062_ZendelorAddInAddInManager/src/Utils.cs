/*
 * Collects helpers for the AddIn manager. They map AddIn type and language enums to the folder and
 * file names used on disk, build template, source and deploy paths from those names, copy
 * directories, unpack template archives, write trace output and retry calls into the VSTA IDE. The
 * path builders all rely on the two name maps filled in the static constructor, so an enum value
 * missing from a map makes the lookup throw KeyNotFoundException. Archive entries are resolved
 * through GetEntryTargetPath, so none can be written outside the target folder.
 */
using System;
using System.Runtime.InteropServices;
using System.Diagnostics;
using System.Threading;
using System.IO;
using System.IO.Compression;

using ICSharpCode.SharpZipLib;
using ICSharpCode.SharpZipLib.Zip;


namespace Zendelor.AddIn.AddInManager
{
	internal static class Utils
	{
		private static System.Collections.Generic.Dictionary<EAddInLanguage, string> m_dictAddInLanguage2Name;
		private static System.Collections.Generic.Dictionary<EAddInType, string> m_dictAddInType2Name;

		static Utils()
		{
			m_dictAddInLanguage2Name = new System.Collections.Generic.Dictionary<EAddInLanguage,string>();
			m_dictAddInLanguage2Name.Add(EAddInLanguage.CSharp, "CSharp");
			m_dictAddInLanguage2Name.Add(EAddInLanguage.VB, "VB");

			m_dictAddInType2Name = new System.Collections.Generic.Dictionary<EAddInType, string>();
			m_dictAddInType2Name.Add(EAddInType.DataScript, "DataScript");
			m_dictAddInType2Name.Add(EAddInType.Import, "Import");
			m_dictAddInType2Name.Add(EAddInType.Export, "Export");
			m_dictAddInType2Name.Add(EAddInType.Verify, "Verify");
		}

		internal static string GetNameForAddInType(EAddInType AddInType)
		{
			return m_dictAddInType2Name[AddInType];
		}

		internal static string GetNameForAddInLanguage(EAddInLanguage AddInLanguage)
		{
			return m_dictAddInLanguage2Name[AddInLanguage];
		}

		/// <summary>
		/// Builds root\language\type.zip; for example, root, CSharp and Import give
		/// root\CSharp\Import.zip.
		/// </summary>
		internal static string GetAddInTemplatePath(
			string TemplateRootDir,
			EAddInLanguage AddInLanguage, 
			EAddInType AddInType)
		{
			string sTemplateName = GetNameForAddInLanguage(AddInLanguage);
			string sFullTemplateName = System.IO.Path.Combine(TemplateRootDir, sTemplateName);

			string sTemplateType = GetNameForAddInType(AddInType) + ".zip";
			sFullTemplateName = System.IO.Path.Combine(sFullTemplateName, sTemplateType);

			return sFullTemplateName;
		}

		/// <summary>
		/// For AddIn type Import and name Foo this gives root\Import\Foo\X4DFooAddIn.dll, inside
		/// the same folder that GetAddInSourcePath returns.
		/// </summary>
		internal static string GetDeployAssemblyPath(
			string AddInRootDir,
			EAddInType AddInType,
			string AddInName)
		{
			string sTargetDir = System.IO.Path.Combine(AddInRootDir, GetNameForAddInType(AddInType));
			sTargetDir = System.IO.Path.Combine(sTargetDir, AddInName);

			string sTargetFile = System.IO.Path.Combine(sTargetDir, "X4D" + AddInName + "AddIn.dll");
			return sTargetFile;
		}

		internal static string GetAddInSourcePath(
			string AddInRootDir,
			EAddInType AddInType,
			string AddInName)
		{
			string sTargetDir = System.IO.Path.Combine(AddInRootDir, GetNameForAddInType(AddInType));
			sTargetDir = System.IO.Path.Combine(sTargetDir, AddInName);

			return sTargetDir;
		}

		/// <summary>
		/// Gives the solution file named after the AddIn, e.g. root\Import\Foo\Foo.sln.
		/// </summary>
		internal static string GetAddInSourceSolutionPath(
			string AddInRootDir,
			EAddInType AddInType,
			string AddInName)
		{
			string sTargetDir = GetAddInSourcePath(AddInRootDir, AddInType, AddInName);

			string sTargetFile = System.IO.Path.Combine(sTargetDir, AddInName + ".sln");
			return sTargetFile;
		}

		internal static void TraceVerbose(string msg)
		{
			StackFrame sf = new StackFrame();
			// When the frame carries no file name, only the method name prefixes the message;
			// otherwise the file and line are added.
			if (String.IsNullOrEmpty(sf.GetFileName()))
			{
				Trace.WriteLine(sf.GetMethod().Name + ": " + msg);
			}
			else
			{
				Trace.WriteLine(sf.GetMethod().Name + "(" + sf.GetFileName() + ", " + sf.GetFileLineNumber() + "): " + msg);
			}
		}

		#region File operations

		internal static void CopyDirectory(string srcPath, string destPath, bool recursive)
		{
			CopyDirectory(new DirectoryInfo(srcPath), new DirectoryInfo(destPath), recursive);
		}

		internal static void CopyDirectory(DirectoryInfo srcPath, DirectoryInfo destPath, bool recursive)
		{
			if (!destPath.Exists)
			{
				destPath.Create();
			}

			// Copy files.
			FileInfo[] files = srcPath.GetFiles();
			foreach (FileInfo file in files)
			{
				// Existing files at the destination are overwritten.
				file.CopyTo(System.IO.Path.Combine(destPath.FullName, file.Name), true);
			}

			// Process subdirs.
			if (recursive)
			{
				DirectoryInfo[] dirs = srcPath.GetDirectories();
				foreach (DirectoryInfo dir in dirs)
				{
					// Each subdirectory is copied into a same-named folder under the destination,
					// which the recursive call creates if needed.
					CopyDirectory(dir, new DirectoryInfo(Path.Combine(destPath.FullName, dir.Name)), recursive);
				}
			}
		}

		///<summary>UnZipArchive unpacks a zip archive</summary>
		 /// <param name="SourcePath">zip archive path to extract</param>
		 /// <param name="TargetPath">output path of the unzipped archive</param>
		 /// <param name="BufferSize">byte buffer size</param>
		 internal static void UnZipArchive(string SourcePath, string TargetPath, int BufferSize)
		 //---------------------------------------------------------------------------------
		 {
			 Stream reader = new FileStream(SourcePath, FileMode.Open, FileAccess.Read);

			 // zip library
			 ZipInputStream zipStream = new ZipInputStream(reader);
			 ZipEntry item = zipStream.GetNextEntry();
			 while (item != null)
			 {
				 if (!item.IsDirectory)
				 {
					 // Entry names are resolved under TargetPath first; an entry whose path
					 // escapes it throws before any file is created.
					 string sEntryPath = GetEntryTargetPath(TargetPath, item.Name);
					 Directory.CreateDirectory(Path.GetDirectoryName(sEntryPath));
					 Stream outstream = new FileStream(sEntryPath, FileMode.Create, FileAccess.Write);
					 byte[] data = new byte[BufferSize];
					 int count;
					 // Copies the entry in BufferSize chunks until Read returns 0; the final Write
					 // with a count of 0 writes nothing.
					 do
					 {
						 count = zipStream.Read(data, 0, data.Length);
						 outstream.Write(data, 0, count);
					 } while (count > 0);
					 outstream.Close();
				 }
				 else if (item.IsDirectory)
				 {
					 Directory.CreateDirectory(GetEntryTargetPath(TargetPath, item.Name));
				 }
				 item = zipStream.GetNextEntry();
			 }
			 zipStream.Close();
			 reader.Close();
		 }

		private static string GetEntryTargetPath(string TargetPath, string EntryName)
		{
			// The trailing separator on the root keeps a sibling such as C:\out2 from passing the
			// prefix test for C:\out. An entry like ..\x.txt resolves outside the root and is
			// rejected.
			string sRoot = Path.GetFullPath(TargetPath + "\\");
			string sFull = Path.GetFullPath(TargetPath + "\\" + EntryName);
			if (!sFull.StartsWith(sRoot, StringComparison.OrdinalIgnoreCase))
			{
				throw new IOException("Zip entry is outside of the target directory: " + EntryName);
			}
			return sFull;
		}

		#endregion

		internal delegate void RetryActionDelegate();

		/// <summary>
		/// Runs the action up to 50 times. A COMException with code CO_E_E_SERVER_EXEC_FAILURE or
		/// WAIT_100 waits 100 ms and tries again, so the retries add up to about five seconds of
		/// waiting. Any other exception is rethrown at once.
		/// </summary>
		internal static void CallIDEWithRetryLogic(RetryActionDelegate RetryAction)
		{
			const int WAIT_100 = -2147418111;

			const int CO_E_E_SERVER_EXEC_FAILURE = -2147417846;

			bool bResult = false;
			int i = 0;
			while ((!bResult) && (i < 50))
			{
				try
				{
					RetryAction.Invoke();
					bResult = true;
				}
				catch (COMException ceotc)
				{
					if ((ceotc.ErrorCode == CO_E_E_SERVER_EXEC_FAILURE) || (ceotc.ErrorCode == WAIT_100))
					{
						System.Threading.Thread.Sleep(100);
					}
					else
					{
						throw ceotc;
					}
				}
				catch (Exception eslt)
				{
					throw eslt;
				}
				++i;
			}
			// Once the counter reaches 50, a generic exception reports the IDE as not responding.
			if (i == 50)
			{
				// Out of retrys 
				throw new Exception("Error: VSTA IDE does not respond. Action aborted...");
			}
		}


		#region USER32.DLL Declarations (provdes access to user32.dll)

		/// <summary>
		/// Change the focus to a given window.
		/// </summary>
		/// <remarks>
		/// If a minimized window receives the focus it will be restored to its original size.
		/// </remarks>
		/// <param name="hwnd">The window handle.</param>
		/// <returns>true for success, otherwise false.</returns>
		[DllImport("User32.dll")]
		internal static extern long SetForegroundWindow(int hwnd);


		/// <summary>
		/// Reads the form's window handle as a 32-bit integer and passes it to the user32 import
		/// above.
		/// </summary>
		internal static long SetForegroundWindow(System.Windows.Forms.Form wnd)
		{
			int hndl = wnd.Handle.ToInt32();
			
			return SetForegroundWindow(hndl);
		}

		#endregion
	}
}
