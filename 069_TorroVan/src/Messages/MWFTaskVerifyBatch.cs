///////////////////////////////////
// Auto generated file, do not edit 
///////////////////////////////////
using System;
using System.ComponentModel.DataAnnotations;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
	[Serializable]
	public class MWFTaskVerifyBatch : MWFTask
	{
		public MWFTaskVerifyBatch()
		{
			InitializeSpecificFields();
		}
		
		public MWFTaskVerifyBatch( MWFTaskVerifyBatch toCopy ): base ( toCopy )
		{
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
