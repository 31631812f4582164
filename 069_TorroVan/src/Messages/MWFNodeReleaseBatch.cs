///////////////////////////////////
// Auto generated file, do not edit 
///////////////////////////////////
using System;
using System.ComponentModel.DataAnnotations;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
	[Serializable]
	public class MWFNodeReleaseBatch : MWFNode
	{
		public MWFNodeReleaseBatch()
		{
			InitializeSpecificFields();
		}
		
		public MWFNodeReleaseBatch( MWFNodeReleaseBatch toCopy ): base ( toCopy )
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
