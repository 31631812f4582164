using System.Linq;
using System.ComponentModel.DataAnnotations;
using Newtonsoft.Json;
using TorroVan.JsonAttributes;
using TorroVan.LowLevel;
using TorroVan.Types;

namespace TorroVan.Messages {
	/// <summary>
	/// Search criteria pairing a thesaurus with a concept. Both start null, and initialization sets
	/// nothing.
	/// </summary>
	[System.Serializable]

	public class MIndexCardConceptSearchCriteria : RestMessage, IMessage
	{
		/// <summary>
		/// Gets or Sets Thesaurus
		/// </summary>
		
		[JsonProperty(PropertyName = "thesaurus")]
		public MCode Thesaurus = null;

		/// <summary>
		/// Gets or Sets Concept
		/// </summary>
		
		[JsonProperty(PropertyName = "concept")]
		public MCode Concept = null;

		/// <summary>
		/// Default constructor
		/// Inialize Attributes to their default values
		/// </summary>
	
		public MIndexCardConceptSearchCriteria() 
		{
			this.InitializeSpecificFields();
		}

		/// <summary>
		/// Copy constructor
		/// </summary>
		/// <param name="toCopy">Copy from</param>
		public MIndexCardConceptSearchCriteria(MIndexCardConceptSearchCriteria toCopy) 
		{	
			// Copies through the runtime type's copy constructor, so subclass types of MCode are
			// kept. Null stays null.
			this.Thesaurus = (toCopy.Thesaurus != null) ? (MCode)System.Activator.CreateInstance(toCopy.Thesaurus.GetType(), toCopy.Thesaurus) : null;
			this.Concept = (toCopy.Concept != null) ? (MCode)System.Activator.CreateInstance(toCopy.Concept.GetType(), toCopy.Concept) : null;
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
