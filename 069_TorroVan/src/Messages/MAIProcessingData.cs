/*
 * Abstract JSON-serializable base for processing data that carries localized labels and
 * descriptions. It also writes its own concrete class name under "sdstype", the same key given to
 * the class-level converter, so subclasses can be told apart.
 */
using System;
using System.Collections.Generic;
using TorroVan.LowLevel;
using TorroVan.Tools;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
	[Serializable]
	[JsonConverter(typeof(TorroVan.JsonAttributes.JsonSubtypes), "sdstype")]
	public abstract class
	MAIProcessingData : RestMessage, IMessage
	{
		#region -=-=-=-=-=-=-=-=-=- Specific fields definition -=-=-=-=-=-=-=-=-=-
		[JsonProperty(PropertyName = "sdstype")]
		public string SdsType
		{
			get
			{
				// Uses the runtime type, so an instance of a subclass named X yields "X" rather
				// than the base class name.
				return GetType().Name;
			}
		}

		[JsonProperty(PropertyName = "labels")]
		public IList<MLocalizedLabel>			Labels = new List<MLocalizedLabel>();

		[JsonProperty(PropertyName = "descriptions")]
		public IList<MLocalizedDescription>		Descriptions = new List<MLocalizedDescription>();
		#endregion


		#region -=-=-=-=-=-=-=-=-=- Constructors -=-=-=-=-=-=-=-=-=-
		public
		MAIProcessingData()
			: base()
		{
			InitializeSpecificFields();
		}

		public
		MAIProcessingData(MAIProcessingData toCopy)  : base()
		{
			// Builds new lists, so adding to or removing from the copy's lists leaves toCopy's
			// lists untouched; the label and description objects themselves are shared by both.
			Labels			= new List<MLocalizedLabel>(toCopy.Labels);
			Descriptions	= new List<MLocalizedDescription>(toCopy.Descriptions);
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
