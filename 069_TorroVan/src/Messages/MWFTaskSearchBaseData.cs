///////////////////////////////////
// Auto generated file, do not edit 
///////////////////////////////////
using System;
using System.ComponentModel.DataAnnotations;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
	[Serializable]
	public class MWFTaskSearchBaseData : MWFSearchBaseData
	{
		[JsonProperty(PropertyName = "user")]
		public MCode User;

		public MWFTaskSearchBaseData()
		{
			InitializeSpecificFields();
		}
		
		public MWFTaskSearchBaseData( MWFTaskSearchBaseData toCopy ): base ( toCopy )
		{
			User = toCopy.User != null ? (MCode)Activator.CreateInstance( toCopy.User.GetType(), toCopy.User ) : null;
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
