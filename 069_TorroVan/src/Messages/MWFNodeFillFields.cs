///////////////////////////////////
// Auto generated file, do not edit 
///////////////////////////////////
using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
	[Serializable]
	public class MWFNodeFillFields : MWFNodeUI
	{
		[JsonProperty(PropertyName = "nodeFields")]
		public IList<MWFNodeFieldInfo> NodeFields = new List<MWFNodeFieldInfo>();

		public MWFNodeFillFields()
		{
			InitializeSpecificFields();
		}
		
		public MWFNodeFillFields( MWFNodeFillFields toCopy ): base ( toCopy )
		{
			NodeFields = new List<MWFNodeFieldInfo>(toCopy.NodeFields);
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
