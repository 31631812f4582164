/*
 * Action message that names a script file and, optionally, a variable to receive the script's
 * result; both strings are serialized and copied alongside the inherited MAction fields.
 */
using System;
using TorroVan.LowLevel;
using TorroVan.Tools;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
	[Serializable]
	public class
	MActionScript : MAction
	{
		#region -=-=-=-=-=-=-=-=-=- Specific fields definition -=-=-=-=-=-=-=-=-=-
		// Javadoc ===============================================================
		/// <summary>
		/// path to the script file in the application data folder.
		/// </summary>
		// =======================================================================
		[JsonProperty(PropertyName = "scriptFile")]
		public string	ScriptFile;

		// Javadoc ===============================================================
		/// <summary>
		/// if specified, this variable receives the result of the script.
		/// </summary>
		// =======================================================================
		[JsonProperty(PropertyName = "resultVariableName")]
		public string	ResultVariableName;
		#endregion


		#region -=-=-=-=-=-=-=-=-=- Constructors -=-=-=-=-=-=-=-=-=-
		public
		MActionScript()
			: base()
		{
			InitializeSpecificFields();
		}

		public
		MActionScript(MActionScript toCopy)
			: base(toCopy)
		{
			// ResultVariableName may be left unspecified; a null value is copied as null, with no
			// value put in its place.
			ScriptFile				= toCopy.ScriptFile;
			ResultVariableName		= toCopy.ResultVariableName;
		}
		#endregion


		#region -=-=-=-=-=-=-=-=-=- Pure Virtual Functions Implementation -=-=-=-=-=-=-=-=-=-
		#endregion


		#region -=-=-=-=-=-=-=-=-=- Virtual Functions Implementation -=-=-=-=-=-=-=-=-=-
		public override void
		Initialize()
		{
			// Calls MAction's Initialize before this class's own setup, the same order the other
			// action messages follow.
			base.Initialize();
			InitializeSpecificFields();
		}
		#endregion


		private void
		InitializeSpecificFields()
		{
		}
	}
}
