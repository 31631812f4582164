using Zendelor.XClassify.CLIX.Config.XToken;

namespace Zendelor.XClassify.CLIX
{
	/// <summary>
	/// Implementation of an XToken.IXTokenTypeDescriptor for the Fuzzy Word XToken Engine.
	/// </summary>
	public class FuzzyWordXTokenTypeDescriptor : IXTokenTypeDescriptor
	{
		//----- internal members ---------------------------------------
		private FuzzyWordXTokenDescriptor _xtDescriptor; // direct handle to descriptor

		//----- public members ---------------------------------------

		/// <summary>
		/// Returns the name of the XToken type. See IXTokenTypeDescriptor.Name.
		/// </summary>
		public virtual string Name => "FuzzyWord";

		/// <summary>
		/// Gives back display name describing the XToken type.
		/// </summary>
		public virtual string DisplayName => "Fuzzy word XToken engine";

		/// <summary>
		/// Reports the complexity of the XToken type.
		/// </summary>
		public virtual int Complexity => 200;

		/// <summary>
		/// Returns the IXTokenDescriptor object of this XToken type.
		/// </summary>
		public virtual IXTokenDescriptor GetXTokenDescriptor()
		{
			// The same descriptor instance is returned on every call; it is created once in the
			// constructor, so callers share it and never get null.
			return this._xtDescriptor;
		}

		/// <summary>
		/// Return configuration dialog (null if no configuration available).
		/// </summary>
		public virtual object GetConfigurationDialog()
		{
			// Null tells the caller that this XToken type has no configuration dialog to show.
			return null;
		}

		//----- internal methods -------------------------------------

		/// <summary>
		/// Creates the descriptor for fuzzy word XTokens.
		/// </summary>
		internal FuzzyWordXTokenTypeDescriptor()
		{
			// Created eagerly so GetXTokenDescriptor needs no null check; the constructor is
			// internal, so instances come only from this assembly.
			this._xtDescriptor = new FuzzyWordXTokenDescriptor();
		}
	}
}
