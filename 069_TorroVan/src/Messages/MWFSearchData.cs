///////////////////////////////////
// Auto generated file, do not edit 
///////////////////////////////////
using System;
using System.ComponentModel.DataAnnotations;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
	[Serializable]
	public class MWFSearchData : MWFSearchBaseData
	{
		[JsonProperty(PropertyName = "workflow")]
		public MCode Workflow;

		public MWFSearchData()
		{
			InitializeSpecificFields();
		}
		
		public MWFSearchData( MWFSearchData toCopy ): base ( toCopy )
		{
			Workflow = toCopy.Workflow != null ? (MCode)Activator.CreateInstance( toCopy.Workflow.GetType(), toCopy.Workflow ) : null;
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
