///////////////////////////////////
// Auto generated file, do not edit 
///////////////////////////////////
using System;
using System.ComponentModel.DataAnnotations;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
	[Serializable]
	public class MWFTaskFillFields : MWFTask
	{
		[JsonProperty(PropertyName = "workflowForm")]
		public MWFForm WorkflowForm;

		public MWFTaskFillFields()
		{
			InitializeSpecificFields();
		}
		
		public MWFTaskFillFields( MWFTaskFillFields toCopy ): base ( toCopy )
		{
			WorkflowForm = toCopy.WorkflowForm != null ? (MWFForm)Activator.CreateInstance( toCopy.WorkflowForm.GetType(), toCopy.WorkflowForm ) : null;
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
