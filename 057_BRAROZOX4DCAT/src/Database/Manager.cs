using System;

using BRAROZO.X4D.CAT.Internal;


namespace BRAROZO.X4D.CAT.Database
{
	/// <summary>
	/// Static class used to control the build process.
	/// </summary>
	///
	public class Manager
	{
		/// <summary>
		/// Baut eine Datenbank auf.
		/// <br/>
		/// Unterverzeichnisse in <c>sSrcPath</c> werden als Tabellennamen
		/// behandelt, Dateien in diesen Unterverzeichnissen als Headerdateien zu den zugehörigen Tabellen.
		/// </summary>
		///
		public static void Build(string sDbPath, string sSrcPath)
		{
			_Compile(true, sDbPath, sSrcPath, 1);
		}
		/// <summary>
		/// Baut eine Datenbank auf.<br/>
		/// Unterverzeichnisse in <c>sSrcPath</c> werden als Tabellennamen
		/// behandelt, Dateien in diesen Unterverzeichnissen als Headerdateien zu den zugehörigen Tabellen.
		/// </summary>
		///
		public static void Build(string sDbPath, string sSrcPath, int iDbgDepth)
		{
			_Compile(true, sDbPath, sSrcPath, iDbgDepth);
		}
		
		/// <summary>
		/// Aktualisiert einen Datenbank.<br/>
		/// Unterverzeichnisse in <c>sSrcPath</c> werden als Tabellennamen
		/// behandelt, Dateien in diesen Unterverzeichnissen als Headerdateien zu den zugehörigen Tabellen.
		/// </summary>
		///
		public static void Update(string sDbPath, string sSrcPath)
		{
			_Compile(false, sDbPath, sSrcPath, 1);
		}
		/// <summary>
		/// Aktualisiert einen Datenbank.<br/>
		/// Unterverzeichnisse in <c>sSrcPath</c> werden als Tabellennamen
		/// behandelt, Dateien in diesen Unterverzeichnissen als Headerdateien zu den zugehörigen Tabellen.
		/// </summary>
		///
		public static void Update(string sDbPath, string sSrcPath, int iDbgDepth)
		{
			_Compile(false, sDbPath, sSrcPath, iDbgDepth);
		}
		
		/// <summary> Baut einen Datenbank nach einer XML-Konfiguration auf. </summary>
		public static string Compile(string sXML)
		{
			return _Compile(sXML, 1);
		}
		public static string Compile(string sXML, int iDbgDepth)
		{
			return _Compile(sXML, iDbgDepth);
		}

		public static void Mirror(string sDbPath, string sDstPath, int iMinVerCnt, double rMinTimeDiff)
		{
			_Mirror(sDbPath, sDstPath, iMinVerCnt, rMinTimeDiff);
		}
		
		public static int Version(string sDbPath)
		{
			return _Version(sDbPath);
		}

		static void _Compile(bool bBuild, string sDbPath, string sSrcPath, int iDbgDepth)
		{
			using (Data oData = new Data())
			{
			// Update is simply the opposite of Build; both paths share the rest of the
			// configuration.
			oData.CreateChildBool("Update", !bBuild);
			oData.CreateChildBool("Clean", false);
			oData.CreateChildStr("DbPath", sDbPath);
			oData.CreateChildStr("SrcPath", sSrcPath);
			oData.CreateChildBool("TabsFromDir", true);
			oData.CreateChildBool("ColsFromFile", true);
			oData.CreateChildInt("ErrMode", 0);

			// Opens a CleanVersion child node; SetToPred below goes back to the parent, so the
			// four values in between are nested inside it.
			oData.SetToNewSucc("CleanVersion");
			// Eval set to "0" leaves the CleanVersion node unevaluated.
			oData.SetAttVal("Eval", "0"); // Unausgewertet lassen

			oData.CreateChildBool("All", false);
			oData.CreateChildBool("Force", false);
			oData.CreateChildInt("MinCnt", 2);
			oData.CreateChildDbl("TimeDiff", 0);
			oData.SetToPred();

			DbBase.Compile(oData, true, iDbgDepth);
			}
		}
		static string _Compile(string sXML, int iDbgDepth)
		{
			using (Data oData = new Data(sXML))
			{
			DbBase.Compile(oData, false, iDbgDepth);
			// Returns the XML after the compile ran, so the caller gets back any values the
			// compile wrote into it.
			return oData.ToString();
			}
		}

		static void _Mirror(string sDbPath, string sDstPath, int iMinVerCnt, double rMinTimeDiff)
		{
			DbBase.Mirror(sDbPath, sDstPath, iMinVerCnt, rMinTimeDiff);
		}
		
		static int _Version(string sDbPath)
		{
			using (DbBase oBase = new DbBase())
			{
			oBase.Load(sDbPath);
			// checked throws an OverflowException instead of silently truncating a data version
			// above int.MaxValue.
			return checked((int)oBase.DataVersion());
			}
		}
	}
}
