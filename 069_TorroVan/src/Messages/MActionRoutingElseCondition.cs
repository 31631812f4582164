/*
 * JSON message holding a single arc name under "arcName", derived directly from RestMessage rather
 * than from MAction.
 */
using System;
using TorroVan.LowLevel;
using TorroVan.Tools;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
	[Serializable]
	public class
	MActionRoutingElseCondition : RestMessage, IMessage
	{
		#region -=-=-=-=-=-=-=-=-=- Specific fields definition -=-=-=-=-=-=-=-=-=-
		// Javadoc ===============================================================
		/// <summary>
		/// Name of the actual arc to go through.
		/// </summary>
		// =======================================================================
		[JsonProperty(PropertyName = "arcName")]
		public string	ArcName;
		#endregion


		#region -=-=-=-=-=-=-=-=-=- Constructors -=-=-=-=-=-=-=-=-=-
		public
		MActionRoutingElseCondition()
			: base()
		{
			InitializeSpecificFields();
		}

		public
		MActionRoutingElseCondition(MActionRoutingElseCondition toCopy)
		{
			ArcName = toCopy.ArcName;
		}
		#endregion


		#region -=-=-=-=-=-=-=-=-=- Pure Virtual Functions Implementation -=-=-=-=-=-=-=-=-=-
		#endregion


		#region -=-=-=-=-=-=-=-=-=- Virtual Functions Implementation -=-=-=-=-=-=-=-=-=-
		public virtual void
		Initialize()
		{
			InitializeSpecificFields();
		}
		#endregion


		private void
		InitializeSpecificFields()
		{
		}
	}
}
