///////////////////////////////////
// Auto generated file, do not edit 
///////////////////////////////////
using System;
using System.ComponentModel.DataAnnotations;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
	[Serializable]
	public class MWFNodeUpload : MWFNodeUI
	{
		[JsonProperty(PropertyName = "isMobileCaptureUpload")]
		public Boolean? IsMobileCaptureUpload;

		[JsonProperty(PropertyName = "server")]
		public String Server;

		[JsonProperty(PropertyName = "login")]
		public String Login;

		[JsonProperty(PropertyName = "password")]
		public String Password;

		[JsonProperty(PropertyName = "requestCode")]
		public String RequestCode;

		[JsonProperty(PropertyName = "unitSettingsId")]
		public Int64? UnitSettingsId;

		[JsonProperty(PropertyName = "firstNameExpression")]
		public String FirstNameExpression;

		[JsonProperty(PropertyName = "lastNameExpression")]
		public String LastNameExpression;

		[JsonProperty(PropertyName = "gender")]
		public String Gender;

		[JsonProperty(PropertyName = "email")]
		public String Email;

		[JsonProperty(PropertyName = "mobile")]
		public String Mobile;

		[JsonProperty(PropertyName = "language")]
		public String Language;

		[JsonProperty(PropertyName = "parentExpression")]
		public String ParentExpression;

		[JsonProperty(PropertyName = "objectType")]
		public MCode ObjectType;

		public MWFNodeUpload()
		{
			InitializeSpecificFields();
		}
		
		public MWFNodeUpload( MWFNodeUpload toCopy ): base ( toCopy )
		{
			IsMobileCaptureUpload = toCopy.IsMobileCaptureUpload;
			Server = toCopy.Server;
			Login = toCopy.Login;
			Password = toCopy.Password;
			RequestCode = toCopy.RequestCode;
			UnitSettingsId = toCopy.UnitSettingsId;
			FirstNameExpression = toCopy.FirstNameExpression;
			LastNameExpression = toCopy.LastNameExpression;
			Gender = toCopy.Gender;
			Email = toCopy.Email;
			Mobile = toCopy.Mobile;
			Language = toCopy.Language;
			ParentExpression = toCopy.ParentExpression;
			ObjectType = toCopy.ObjectType != null ? (MCode)Activator.CreateInstance( toCopy.ObjectType.GetType(), toCopy.ObjectType ) : null;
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
