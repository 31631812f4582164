using System.Collections.Generic;

using BRAROZO.X4D.CAT.Internal;
using BRAROZO.X4D.CAT;


namespace BRAROZO.X4D.CAT.Extended
{
	internal class AuxFct
	{
		/// <summary> Liefert <c>true</c>, wenn die übergebene Liste <c>null</c> oder leer ist. </summary>
		internal static bool IsEmpty<T>(List<T> oList)
		{
			return oList == null || oList.Count == 0;

		}
		/// <summary> gibt den letzten Eintrag der übergebenen Liste zurück </summary>
		internal static T Last<T>(List<T> oList)
		{
			// Throws ArgumentOutOfRangeException on an empty list; call IsEmpty first.
			return oList[oList.Count - 1];
		}
		internal static T Last<T>(List<T> oList, int i)
		{
			// i counts back from the end: 0 gives the last entry, 1 the one before it.
			return oList[oList.Count - i - 1];
		}

		/// <summary> speichert die Liste <c>Strings</c> in den Knoten <c>sName</c> der Klasse <c>Data</c> ab </summary>
		/// <param name="oData"></param>
		/// <param name="sName"></param>
		internal	static void Dump(Data oData, string sName, List<string> oList)
		{
			// Null or empty strings are skipped, so they never produce empty nodes.
			if (oList == null)
				return;

			foreach(string s in oList)
				if (!string.IsNullOrEmpty(s))
					oData.CreateChildStr(sName, s);
		}
		/// <summary> speichert die Liste <c>Strings</c> in den Knoten <c>sName</c> der Klasse <c>Data</c> mit einem Attribut <c>LeftRight</c> ab.
		/// Reagiert nicht bei <c>null</c>-Listen. </summary>
		/// <param name="oData">die Data-Klasse in die hineingeschrieben wird</param>
		/// <param name="sName">der zu erzeugende Knotenname</param>
		/// <param name="sLeftRight">das Attribut</param>
		/// <param name="oList">der zu bearbeitende Listen-Inhalt</param>
		internal	static void Dump(Data oData, string sName, string sLeftRight, List<string> oList)
		{
			if (oList == null)
				return;

			// Every node written in one call gets the same LeftRight attribute.
			StrPair[]	oa = new StrPair[] { new StrPair(@"LeftRight", sLeftRight), };

			foreach(string s in oList)
				if (!string.IsNullOrEmpty(s))
					oData.CreateChildStr(sName, s, oa);

		}

		/// <summary> leitet zu einer übergebenen XML-Instanz (<see cref="Data"/>) die Strings einer Knoten-Zeichenkette 
		/// in einer Klassen-<see cref="List{T}"/> weiter </summary>
		/// <param name="oData">übergebene XML-Instanz</param>
		/// <param name="sName">Name des XML-Knotens</param>
		/// <param name="sLeftRight">Attributzeichenkette, welche je nach Bedarf leer sein kann</param>
		/// <returns>geladene oder neue <see cref="List{T}"/> oder <c>null</c></returns>
		internal static List<string> Load(Data oData, string sName, string sLeftRight)
		{
			List<string> oList = new List<string>();
			int[] Succ = oData.GetNamedSuccArr(sName);

			// No matching nodes gives null, not an empty list.
			if (Succ == null || Succ.Length == 0)
				return null;

			// The current node is saved and restored afterwards, so the caller's position in oData
			// does not change.
			int iSave = oData.GetNodeId();

			foreach (int i in Succ)
			{
				oData.SetToNode(i);
				string s = oData.GetAttVal("LeftRight");

				// Only nodes whose LeftRight value equals the argument are taken; the comparison
				// is by string value, so a null argument matches nodes without the attribute.
				if (s != sLeftRight) continue;
				oList.Add(oData.GetValStr());
			}

			oData.SetToNode(iSave);

			if (oList.Count == 0)
				return null;

			return oList;
		}

		/// <summary> leitet zu einer übergebenen XML-Instanz (<see cref="Data"/>) die Strings einer Knoten-Zeichenkette 
		/// in einer Klassen-<see cref="List{T}"/> weiter </summary>
		/// <param name="oData">übergebene XML-Instanz</param>
		/// <param name="sNode">Name des XML-Knotens</param>
		/// <returns>geladene oder neue <see cref="List{T}"/> oder <c>null</c></returns>
		internal	static List<string> LoadFromXML(Data oData, string sNode)
		{
			List<string>	oList = new List<string>();

			int[] oNodeList		= oData.GetNamedSuccArr(sNode);

			// No matching nodes gives null.
			if (oNodeList == null)
				return null;

			foreach(int i in oNodeList)
			{
				oData.SetToNode(i);
				string s		= oData.GetValStr();
				// Goes back to the parent after each child, so the next SetToNode starts from the
				// same level.
				oData.SetToPred();

				if (!string.IsNullOrEmpty(s))
					oList.Add(s);
			}

			if (oList.Count == 0)
				return null;

			return oList;
		}

		internal static Replacements ReadReplacements(Data oData)
		{
			Replacements oRepl		= new Replacements();

			// User-Defined Replacements

			if (oData.GetChildValInt(@"ExpandStdClass", 0) != 0)
				oRepl.AddStandard = true;

			int[] oRepls				= oData.GetNamedSuccArr(@"Replacement");

			if (oRepls != null && oRepls.Length > 0)
			{
				foreach (int i in oRepls)
				{
					// The current node is not restored after the loop, so the caller's position in
					// oData changes.
					oData.SetToNode(i);
			
					string s			= oData.GetValStr();
					
					// The first value of the string becomes the source Char; whatever follows its
					// text becomes the replacement.
					Char oFrom		= new Char(s);

					s					= s.Substring(oFrom.ToString().Length);

					Replacement oR	= new Replacement(oFrom, s);
							oR.Replacements = s;
					oRepl.SimpleReplacements.Add(oR);
				}
			}

			// Returns null when neither a standard class nor any replacement was set.
			if (!oRepl.Empty)
				return oRepl;
			return null;
		}
	}
}
