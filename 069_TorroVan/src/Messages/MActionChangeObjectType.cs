/*
 * Action message holding three string expressions, for the object, its object type and its parent,
 * serialized to JSON under lowercase keys and copied field by field.
 */
using System;
using TorroVan.LowLevel;
using TorroVan.Tools;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
	[Serializable]
	public class
	MActionChangeObjectType : MAction
	{
		#region -=-=-=-=-=-=-=-=-=- Specific fields definition -=-=-=-=-=-=-=-=-=-
		[JsonProperty(PropertyName = "objectexpression")]
		public string					Objectexpression;
		[JsonProperty(PropertyName = "objecttypeexpression")]
		public string					Objecttypeexpression;
		[JsonProperty(PropertyName = "parentexpression")]
		public string					Parentexpression;
		#endregion

		#region -=-=-=-=-=-=-=-=-=- Constructors -=-=-=-=-=-=-=-=-=-
		public
		MActionChangeObjectType()
			: base()
		{
			InitializeSpecificFields();
		}

		public
		MActionChangeObjectType(MActionChangeObjectType toCopy)
			: base(toCopy)
		{
			// Strings are immutable, so plain assignment gives an independent copy; the inherited
			// part has already been handed to the MAction copy constructor.
			Objectexpression = toCopy.Objectexpression;
			Objecttypeexpression = toCopy.Objecttypeexpression;
			Parentexpression = toCopy.Parentexpression;
		}
		#endregion


		#region -=-=-=-=-=-=-=-=-=- Pure Virtual Functions Implementation -=-=-=-=-=-=-=-=-=-
		#endregion


		#region -=-=-=-=-=-=-=-=-=- Virtual Functions Implementation -=-=-=-=-=-=-=-=-=-
		public override void
		Initialize()
		{
			// Runs the base reset first and then this level's own setup.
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
