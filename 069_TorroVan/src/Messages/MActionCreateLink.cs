using System;
using TorroVan.LowLevel;
using TorroVan.Tools;
using Newtonsoft.Json;

namespace TorroVan.Messages
{
	/// <summary>
	/// Workflow action message that creates a link between objects.
	/// </summary>
	[Serializable]
	public class
	MActionCreateLink : MAction
	{
		#region -=-=-=-=-=-=-=-=-=- Specific fields definition -=-=-=-=-=-=-=-=-=-
		// Javadoc ===============================================================
		/// <summary>
		/// if the following property is set, the action will decide on the link-
		/// category using the next action.
		/// </summary>
		// =======================================================================
		[JsonProperty(PropertyName = "linkCategory")]
		public MActionDecision			LinkCategory;

		// Javadoc ===============================================================
		/// <summary>
		/// When linkCategory is set, sourceObjectExpression must evaluate to the
		/// umid of the source-object. When linkCategory is not set, the expression
		/// must evaluate to a boolean value representing the direction of the link:
		///  * true: source is the originally selected object.
		///  * false: target is the originally selected object.
		/// </summary>
		// =======================================================================
		[JsonProperty(PropertyName = "sourceObjectExpression")]
		public string					SourceObjectExpression;

		// Javadoc ===============================================================
		/// <summary>
		/// This expression must evaluate to the UMID of the target object.
		/// </summary>
		// =======================================================================
		[JsonProperty(PropertyName = "targetObjectExpression")]
		public string					TargetObjectExpression;
		#endregion


		#region -=-=-=-=-=-=-=-=-=- Constructors -=-=-=-=-=-=-=-=-=-
		public
		MActionCreateLink()
			: base()
		{
			InitializeSpecificFields();
		}

		/// <summary>
		/// Copy constructor: the base copies the inherited fields, and this class copies its own.
		/// </summary>
		public
		MActionCreateLink(MActionCreateLink toCopy)
			: base(toCopy)
		{
			// Makes a deep copy of LinkCategory by calling its runtime type's copy constructor, so
			// that subtype must have a public constructor that takes that type. A null stays null.
			LinkCategory				= toCopy.LinkCategory == null ? null :
											(MActionDecision)Activator.CreateInstance(toCopy.LinkCategory.GetType(), toCopy.LinkCategory);
			SourceObjectExpression		= toCopy.SourceObjectExpression;
			TargetObjectExpression		= toCopy.TargetObjectExpression;
		}
		#endregion


		#region -=-=-=-=-=-=-=-=-=- Pure Virtual Functions Implementation -=-=-=-=-=-=-=-=-=-
		#endregion


		#region -=-=-=-=-=-=-=-=-=- Virtual Functions Implementation -=-=-=-=-=-=-=-=-=-
		public override void
		Initialize()
		{
			base.Initialize();
			InitializeSpecificFields();
		}
		#endregion


		private void
		InitializeSpecificFields()
		{
		}
	}
}
