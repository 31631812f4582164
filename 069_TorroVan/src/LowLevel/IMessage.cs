using System;

namespace TorroVan.LowLevel
{
	///<summary>
	/// Base interface for all objects that are serializable into DocCenterXML or JSON,
	/// against a service declared in an override of ISessionManager.
	/// Messages are never manipulated directly but read and written by the low level connection.
	///</summary>
	public interface IMessage
	{
		///<summary>
		/// Forces data initialization (MACollectionAbstract<>)
		///</summary>
		void Initialize();

		/// <summary>
		/// Reads sub messages from the stream.
		/// Starts from the context current marker.
		/// Sub readers are provided by config.
		/// </summary>
		void ReadFromXML(DeserializationContext context);

		/// <summary>
		/// Reads sub messages from the stream.
		/// Starts from the context current marker.
		/// Sub readers are provided by config.
		/// </summary>
		void ReadFromJSON(DeserializationContext context);

		/// <summary>
		/// Writes the current message to a XML stream.
		/// Override the message tag if needed by the protocol.
		/// </summary>
		void WriteToXML(SerializationContext context, System.String rootTagOverride, System.Type defaultType);
		
		/// <summary>
		/// Writes the current message to a JSON stream.
		/// Override the message tag if needed by the protocol.
		/// </summary>
		void WriteToJSON(SerializationContext context, System.String rootTagOverride, System.Type defaultType);
		
		/// <summary>
		/// Writes current message as a JSON object.
		/// </summary>
		void WriteToJSON(SerializationContext context, System.Type defaultType);
	}
}
