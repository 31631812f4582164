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
	public class MWFNodeDispatch : MWFNodeUI
	{
		[JsonProperty(PropertyName = "linkCategory")]
		public MCode LinkCategory;

		[JsonProperty(PropertyName = "linkDirection")]
		public string LinkDirection;

		[JsonProperty(PropertyName = "workflowCode")]
		public MCode WorkflowCode;

		[JsonProperty(PropertyName = "userGroupFilter")]
		public IList<MCode> UserGroupFilter = new List<MCode>();

		public MWFNodeDispatch()
		{
			InitializeSpecificFields();
		}
		
		public MWFNodeDispatch( MWFNodeDispatch toCopy ): base ( toCopy )
		{
			LinkCategory = toCopy.LinkCategory != null ? (MCode)Activator.CreateInstance( toCopy.LinkCategory.GetType(), toCopy.LinkCategory ) : null;
			LinkDirection = toCopy.LinkDirection;
			WorkflowCode = toCopy.WorkflowCode != null ? (MCode)Activator.CreateInstance( toCopy.WorkflowCode.GetType(), toCopy.WorkflowCode ) : null;
			UserGroupFilter = new List<MCode>(toCopy.UserGroupFilter);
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
