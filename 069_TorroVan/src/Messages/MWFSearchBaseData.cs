///////////////////////////////////
// Auto generated file, do not edit 
///////////////////////////////////
using System;
using System.ComponentModel.DataAnnotations;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
	[Serializable]
	public class MWFSearchBaseData : RestMessage, TorroVan.LowLevel.IMessage
	{
		[JsonProperty(PropertyName = "paging")]
		public MSearchPaging Paging;

		[JsonProperty(PropertyName = "hideLogicallyDeletedObjects")]
		public Boolean? HideLogicallyDeletedObjects;

		public MWFSearchBaseData()
		{
			InitializeSpecificFields();
		}
		
		public MWFSearchBaseData( MWFSearchBaseData toCopy )
		{
			Paging = toCopy.Paging != null ? (MSearchPaging)Activator.CreateInstance( toCopy.Paging.GetType(), toCopy.Paging ) : null;
			HideLogicallyDeletedObjects = toCopy.HideLogicallyDeletedObjects;
		}

		public virtual void Initialize()
		{
			InitializeSpecificFields();
		}

		void InitializeSpecificFields()
		{
			this.HideLogicallyDeletedObjects = false;
		}

	}
} // TorroVan.Messages
