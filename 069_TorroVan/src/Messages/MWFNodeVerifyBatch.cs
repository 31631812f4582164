///////////////////////////////////
// Auto generated file, do not edit 
///////////////////////////////////
using System;
using System.ComponentModel.DataAnnotations;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
	[Serializable]
	public class MWFNodeVerifyBatch : MWFNodeUI
	{
		[JsonProperty(PropertyName = "verifyServiceURL")]
		public String VerifyServiceURL;

		[JsonProperty(PropertyName = "batchId")]
		public MCode BatchId;

		public MWFNodeVerifyBatch()
		{
			InitializeSpecificFields();
		}
		
		public MWFNodeVerifyBatch( MWFNodeVerifyBatch toCopy ): base ( toCopy )
		{
			VerifyServiceURL = toCopy.VerifyServiceURL;
			BatchId = toCopy.BatchId != null ? (MCode)Activator.CreateInstance( toCopy.BatchId.GetType(), toCopy.BatchId ) : null;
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
