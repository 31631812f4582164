///////////////////////////////////
// Auto generated file, do not edit 
///////////////////////////////////
using System;
using System.ComponentModel.DataAnnotations;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
	[Serializable]
	public class MWFTaskUpload : MWFTask
	{
		[JsonProperty(PropertyName = "requestId")]
		public Int64? RequestId;

		[JsonProperty(PropertyName = "objectType")]
		public MCode ObjectType;

		[JsonProperty(PropertyName = "objectParentId")]
		public MCode ObjectParentId;

		public MWFTaskUpload()
		{
			InitializeSpecificFields();
		}
		
		public MWFTaskUpload( MWFTaskUpload toCopy ): base ( toCopy )
		{
			RequestId = toCopy.RequestId;
			ObjectType = toCopy.ObjectType != null ? (MCode)Activator.CreateInstance( toCopy.ObjectType.GetType(), toCopy.ObjectType ) : null;
			ObjectParentId = toCopy.ObjectParentId != null ? (MCode)Activator.CreateInstance( toCopy.ObjectParentId.GetType(), toCopy.ObjectParentId ) : null;
		}

		public override void Initialize()
		{
			base.Initialize();
			InitializeSpecificFields();
		}

		void InitializeSpecificFields()
		{

		}

	}
} // TorroVan.Messages
