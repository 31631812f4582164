///////////////////////////////////
// Auto generated file, do not edit 
///////////////////////////////////
using System;
using System.ComponentModel.DataAnnotations;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
	[Serializable]
	public class MWFStartExecutionData : RestMessage, TorroVan.LowLevel.IMessage
	{
		[JsonProperty(PropertyName = "workflow")]
		public MCode Workflow;

		[JsonProperty(PropertyName = "objectId")]
		public MCode ObjectId;

		public MWFStartExecutionData()
		{
			InitializeSpecificFields();
		}
		
		public MWFStartExecutionData( MWFStartExecutionData toCopy )
		{
			Workflow = toCopy.Workflow != null ? (MCode)Activator.CreateInstance( toCopy.Workflow.GetType(), toCopy.Workflow ) : null;
			ObjectId = toCopy.ObjectId != null ? (MCode)Activator.CreateInstance( toCopy.ObjectId.GetType(), toCopy.ObjectId ) : null;
		}

		public virtual void Initialize()
		{
			InitializeSpecificFields();
		}

		void InitializeSpecificFields()
		{

		}

	}
} // TorroVan.Messages
