using System.Linq;
using System.ComponentModel.DataAnnotations;
using Newtonsoft.Json;
using TorroVan.JsonAttributes;
using TorroVan.LowLevel;
using TorroVan.Types;

namespace TorroVan.Messages {
	/// <summary>
	/// Names the object and version whose signatures are synchronized. Both start null, and
	/// initialization sets nothing.
	/// </summary>
	[System.Serializable]

	public class MDocumentSignatureSynchronizationRequest : RestMessage, IMessage
	{
		/// <summary>
		/// Gets or Sets Object
		/// </summary>
		
		[JsonProperty(PropertyName = "object")]
		public MCode Object = null;

		/// <summary>
		/// Gets or Sets Version
		/// </summary>
		
		[JsonProperty(PropertyName = "version")]
		public MCode Version = null;

		/// <summary>
		/// Default constructor
		/// Inialize Attributes to their default values
		/// </summary>
	
		public MDocumentSignatureSynchronizationRequest() 
		{
			this.InitializeSpecificFields();
		}

		/// <summary>
		/// Copy constructor
		/// </summary>
		/// <param name="toCopy">Copy from</param>
		public MDocumentSignatureSynchronizationRequest(MDocumentSignatureSynchronizationRequest toCopy) 
		{	
			// Uses the runtime type's copy constructor so subclasses survive the copy. A null
			// source field gives a null copy.
			this.Object = (toCopy.Object != null) ? (MCode)System.Activator.CreateInstance(toCopy.Object.GetType(), toCopy.Object) : null;
			this.Version = (toCopy.Version != null) ? (MCode)System.Activator.CreateInstance(toCopy.Version.GetType(), toCopy.Version) : null;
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
