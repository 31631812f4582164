using System.Linq;
using System.ComponentModel.DataAnnotations;
using Newtonsoft.Json;
using TorroVan.JsonAttributes;
using TorroVan.LowLevel;
using TorroVan.Types;

namespace TorroVan.Messages {
	/// <summary>
	/// Names a supervisor and an operator for a delegation substitute. Both codes start null, and
	/// nothing is set by default.
	/// </summary>
	[System.Serializable]

	public class MDelegationDefinitionSubstituteData : RestMessage, IMessage
	{
		/// <summary>
		/// Gets or Sets Supervisor
		/// </summary>
		
		[JsonProperty(PropertyName = "supervisor")]
		public MCode Supervisor = null;

		/// <summary>
		/// Gets or Sets Oper
		/// </summary>
		
		[JsonProperty(PropertyName = "oper")]
		public MCode Oper = null;

		/// <summary>
		/// Default constructor
		/// Inialize Attributes to their default values
		/// </summary>
	
		public MDelegationDefinitionSubstituteData() 
		{
			this.InitializeSpecificFields();
		}

		/// <summary>
		/// Copy constructor
		/// </summary>
		/// <param name="toCopy">Copy from</param>
		public MDelegationDefinitionSubstituteData(MDelegationDefinitionSubstituteData toCopy) 
		{	
			// Copies through the runtime type's copy constructor, so a subclass of MCode is kept.
			// Null stays null.
			this.Supervisor = (toCopy.Supervisor != null) ? (MCode)System.Activator.CreateInstance(toCopy.Supervisor.GetType(), toCopy.Supervisor) : null;
			this.Oper = (toCopy.Oper != null) ? (MCode)System.Activator.CreateInstance(toCopy.Oper.GetType(), toCopy.Oper) : null;
		}

		/// <summary>
		/// Initialize all parameters to their default values
		/// </summary>
        public virtual void Initialize()
        {
			this.InitializeSpecificFields();
		}
		

		/// <summary>
		/// Initialize specific fields to their default values
		/// </summary>
		private void InitializeSpecificFields()
		{
		}
	}
}
