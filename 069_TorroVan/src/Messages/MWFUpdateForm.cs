///////////////////////////////////
// Auto generated file, do not edit 
///////////////////////////////////
using System;
using System.ComponentModel.DataAnnotations;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
	[Serializable]
	public class MWFUpdateForm : RestMessage, TorroVan.LowLevel.IMessage
	{
		[JsonProperty(PropertyName = "code")]
		public MCode Code;

		[JsonProperty(PropertyName = "form")]
		public MWFForm Form;

		public MWFUpdateForm()
		{
			InitializeSpecificFields();
		}
		
		public MWFUpdateForm( MWFUpdateForm toCopy )
		{
			Code = toCopy.Code != null ? (MCode)Activator.CreateInstance( toCopy.Code.GetType(), toCopy.Code ) : null;
			Form = toCopy.Form != null ? (MWFForm)Activator.CreateInstance( toCopy.Form.GetType(), toCopy.Form ) : null;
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
