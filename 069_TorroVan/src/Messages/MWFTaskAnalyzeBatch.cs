///////////////////////////////////
// Auto generated file, do not edit 
///////////////////////////////////
using System;
using System.ComponentModel.DataAnnotations;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
	[Serializable]
	public class MWFTaskAnalyzeBatch : MWFTask
	{
		public MWFTaskAnalyzeBatch()
		{
			InitializeSpecificFields();
		}
		
		public MWFTaskAnalyzeBatch( MWFTaskAnalyzeBatch toCopy ): base ( toCopy )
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
