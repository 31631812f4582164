namespace TorroVan.LowLevel
{
	/// <summary>
	/// The protocol to use to communicate with server
	///   - using plain text
	///   - using JSON encoding
	/// </summary>
	public enum HeaderProtocol
	{
		/// <summary>
		/// The XML format matching ReadFromXML/WriteToXML on messages.
		/// </summary>
		DocCenterXmlProtocol,		// Old protocol DocCenter
		/// <summary>
		/// The JSON format matching ReadFromJSON/WriteToJSON on messages.
		/// </summary>
		TorroVanJsonProtocol,		// New protocol for TorroVan Software
	}
}
