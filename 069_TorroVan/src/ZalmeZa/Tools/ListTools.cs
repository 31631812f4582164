using System;
using System.Collections.Generic;
using System.Collections;
using System.Linq;
using System.Xml;
using TorroVan.LowLevel;

namespace ZalmeZa.Tools
{
	/// <summary>
	/// Tools class to manage messages.
	/// </summary>
	/// <typeparam name="M">Type of message.</typeparam>
	public class ListTools<M> where M : IMessage
	{
		/// <summary>
		/// Read a list of Messages from a node 
		/// </summary>
		/// <param name="list">the list</param>
		/// <param name="context">The deserialization context to use for this operation.</param>
		/// <param name="elementName">name of element to read.</param>
		/// <param name="elementType">type of element to read.</param>
		public static void ReadListInElement(IList<M> list, DeserializationContext context, String elementName, Type elementType)
		{
			/* The XML reader must be positionned at the start of the first message's XML node */
			Int32 depth = context.XmlTextReader.Depth + 1;
			// Counter used only to label each message in the error context, e.g. "item[2]".
			Int32 messageNumber = 0;
			
			// A self-closing element has no children and no end tag, so reading on would run into
			// the parent's content.
			if (context.XmlTextReader.IsEmptyElement)
			{
				/* that's a list with 0 messages */
				return;
			}
			
			while (true)
			{
				context.XmlTextReader.Read();
				// Only direct children with the expected name are read; deeper nodes and other
				// names are skipped.
				if ( (context.XmlTextReader.Depth == depth) && (context.XmlTextReader.NodeType == XmlNodeType.Element) &&
				    (context.XmlTextReader.Name == elementName) )
				{
					// Context is pushed before reading so errors name the item; an exception while
					// reading skips the pop.
					context.ErrorBag.PushContext(context.XmlTextReader.Name + "[" + messageNumber + "]");
					M newMsg = (M) (object) XMLTools.ReadCompatibleObject(context, elementType);
					list.Add(newMsg);
					context.ErrorBag.PopContext();
					++messageNumber;
				}
				else if (context.XmlTextReader.Depth < depth)
				{
					break;
				}
			}
		}

		/// <summary>
		/// Read a list of Messages from a JSON array property
		/// </summary>
		/// <param name="MessageList">the list to fill.</param>
		/// <param name="Context">The deserialization context to use for this operation.</param>
		/// <param name="elementName">name of element to read.</param>
		/// <param name="ElementType">type of element to read.</param>
		public static void ReadListInJsonElement (IList<M> MessageList, DeserializationContext Context, String elementName, Type ElementType)
		{
			int MessageNumber = 0;

			if (MessageList == null)
			{
				throw new ArgumentNullException ("MessageList");
			}

			//Check that the current element is a start-array
			if ( Context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.PropertyName)
				return;

			Context.JsonTextReader.Read();
			if ( Context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.StartArray)
				return;

			while ( true )
			{
				if ( !Context.JsonTextReader.Read() )
					throw new Newtonsoft.Json.JsonReaderException ("Unable to decode message -- unexpected end of stream");
				// Each array item must be an object; other token types are skipped without being
				// read as messages.
				if ( Context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.StartObject )
				{
					M newMsg = (M)(object) JSONTools.ReadCompatibleObject (Context, ElementType);
					MessageList.Add (newMsg);
				}
				else if ( Context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.EndArray)
				{
					break;
				}

				MessageNumber++;
			}
		}
	}
}
