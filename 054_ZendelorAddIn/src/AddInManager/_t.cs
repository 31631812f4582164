/*
 * Writes trace text to the Windows debug output through OutputDebugString, each line prefixed with
 * "AddInManager:: " and the source, and logs where a named DLL sits in the GAC folder beneath the
 * Windows directory.
 */
using System;
using System.IO;
using System.Diagnostics;
using System.Runtime.InteropServices;

namespace Zendelor.AddIn.AddInManager
{
	static class _t
	{
		internal const string csTitle = "AddInManager";

		[DllImport("kernel32.dll", EntryPoint = "OutputDebugString")]
		private static extern void OutputDebugString(string lpOutputString);

		internal static void safeTrace(string source, string message)
		{
			// safeTrace always writes; debugTrace below is identical but, being
			// Conditional("DEBUG"), its calls are compiled out unless DEBUG is defined.
			OutputDebugString(csTitle + ":: " + source + ": " + message + System.Environment.NewLine);
		}

		[Conditional("DEBUG")]
		internal static void debugTrace(string source, string message)
		{
			OutputDebugString(csTitle + ":: " + source + ": " + message + System.Environment.NewLine);
		}
		/// <summary>
		/// checks the dll files and logs the information on a given file
		/// </summary>
		/// <param name="filename">name of dll file</param>
		internal static void DisplayVersionInfo(string filename)
		{
			try
			{
				// If the system folder is C:\Windows\System32, GetWinDir gives C:\Windows and the
				// search runs under C:\Windows\ASSEMBLY\ and all of its subfolders.
				string path = GetWinDir() + "\\ASSEMBLY\\";
				string[] dllFiles = Directory.GetFiles(path, filename + ".dll", SearchOption.AllDirectories);

				foreach (string dll in dllFiles)
				{
					string info = System.Diagnostics.FileVersionInfo.GetVersionInfo(dll).ProductVersion;
					// Copies whose path contains "NativeImage" are logged without their version
					// text, and each logged folder has the GAC root removed.
					if (dll.IndexOf("NativeImage") != -1)
					{
						Logging.LogMessage(Logging.ELogLevel.Debug, string.Format("Found {0} in the GAC under {1} as a native image", filename, Path.GetDirectoryName(dll).Replace(path, "")));
					}
					else
					{
						Logging.LogMessage(Logging.ELogLevel.Debug, string.Format("Found {0} in the GAC under {1} with version information:\r\n{2}", filename, Path.GetDirectoryName(dll).Replace(path, ""), info));
					}
				}

			}
			catch (Exception )
			{
				//don't care about error messages   
			}
		}

		private static string GetWinDir()
		{
			// The Windows directory is taken as the parent of the system folder, which GetFullPath
			// resolves from the trailing "..".
			string path = System.Environment.GetFolderPath(System.Environment.SpecialFolder.System);
			//Parent Dir of System (aka. the WinDir)
			return Path.GetFullPath(path + @"\..");
		}
	}
}
