using System;
using System.Collections.Generic;
using System.Collections;
using TorroVan.Types;
using TorroVan.LowLevel;
using System.Globalization;
using System.Reflection;
using Newtonsoft.Json;

namespace ZalmeZa.Tools
{
	/// <summary>
	/// Tools for json deserialization and serialization.
	/// </summary>
	public sealed class JSONTools
	{
		//Read the contents of an element (start read at first content token) (type Mandatory)
		public static string ReadMandatoryStringInElement (DeserializationContext Context)
		{
			// Advances to the value token; a JSON null value makes ToString throw here, so use the
			// optional reader when the value may be absent.
			Context.JsonTextReader.Read();
			return (Context.JsonTextReader.Value).ToString();
		}

		//Read the contents of an element (start read at first content token) (type Optional)
		public static string ReadOptionalStringInElement(DeserializationContext Context)
		{
			Context.JsonTextReader.Read();
			return Context.JsonTextReader.Value == null ? null : (Context.JsonTextReader.Value).ToString();
		}

		//Read the content of a boolean element of JSON document (type Optional)
		public static bool? ReadOptionalBoolInElement(DeserializationContext Context)
		{

			Context.JsonTextReader.Read();
			string value = Context.JsonTextReader.Value == null ? null : (Context.JsonTextReader.Value).ToString();
			if ( value != null )
			{
				value = value.ToLower();
				// Matching is case-insensitive after ToLower: "True", "Y" and "1" give true; any
				// other non-null text gives false.
				if ( value.Equals("true") || value.Equals("y") || value.Equals("1") )
				{
					return true;
				}
				else
				{
					return false;
				}
			}
			else
				return null;
		}
		//Read the content of a boolean element of JSON document (type Mandatory)
		public static bool ReadMandatoryBoolInElement(DeserializationContext Context)
		{
			// A missing or null value maps to false, so absence cannot be told apart from an
			// explicit false.
			bool? result = ReadOptionalBoolInElement (Context);
			if ( result == null)
				return false;
			
			return result.Value;
		}

		//Read the content of an integer element of JSON document (type Optional)
		public static int? ReadOptionalIntInElement(DeserializationContext Context)
		{
			Context.JsonTextReader.Read();
			string value = Context.JsonTextReader.Value == null ? null : (Context.JsonTextReader.Value).ToString();
			if (value != null)
				return int.Parse (value);
			else
				return null;
		}
		//Read the content of an integer element of JSON document (type Mandatory)
		public static int ReadMandatoryIntInElement(DeserializationContext Context)
		{
			int? result = ReadOptionalIntInElement (Context);
			// A missing value maps to 0, indistinguishable from a real zero.
			if ( result == null)
				return 0;
			
			return result.Value;
		}

		//Read the content of a long element of JSON document (type Optional)
		public static long? ReadOptionalLongInElement(DeserializationContext Context)
		{
			Context.JsonTextReader.Read();
			string value = Context.JsonTextReader.Value == null ? null : (Context.JsonTextReader.Value).ToString();
			if (value != null)
				return long.Parse (value);
			else
				return null;
		}
		//Read the content of a long element of JSON document (type Mandatory)
		public static long ReadMandatoryLongInElement(DeserializationContext Context)
		{
			long? result = ReadOptionalLongInElement (Context);
			if ( result == null)
				return 0;
			
			return result.Value;
		}

		//Read the content of a decimal element of JSON document (type Optional)
		public static decimal? ReadOptionalDecimalInElement(DeserializationContext Context)
		{
			Context.JsonTextReader.Read();
			string value = Context.JsonTextReader.Value == null ? null : (Context.JsonTextReader.Value).ToString();
			if (value != null)
				return (decimal) double.Parse(value);
			else
				return null;
		}
		//Read the content of a decimal element of JSON document (type Mandatory)
		public static decimal ReadMandatoryDecimalInElement(DeserializationContext Context)
		{
			decimal? result = ReadOptionalDecimalInElement(Context);
			if (result == null)
				return 0.0m;

			return result.Value;
		}

		//Read the content of a Time element of JSON document (type Optional)
		public static DateTime? ReadOptionalTimeInElement(DeserializationContext Context)
		{
			Context.JsonTextReader.Read();
			string value = Context.JsonTextReader.Value == null ? null : (Context.JsonTextReader.Value).ToString();
			if (value != null)
				return DateTime.ParseExact (value, "s", CultureInfo.InvariantCulture);
			else
				return null;
		}
		//Read the content of a Time element of JSON document (type Mandatory)
		public static DateTime ReadMandatoryTimeInElement(DeserializationContext Context)
		{
			DateTime? result = ReadOptionalTimeInElement(Context);
			if (result == null)
				return new DateTime();

			return result.Value;
		}

		//Read the content of a Date element of JSON document (type Optional)
		public static DateTime? ReadOptionalDateInElement(DeserializationContext Context)
		{
			Context.JsonTextReader.Read();
			string value = Context.JsonTextReader.Value == null ? null : (Context.JsonTextReader.Value).ToString();
			if (value != null)
				return DateTime.ParseExact (value, new string[] { "yyyy-MM-dd", "s" }, CultureInfo.InvariantCulture, DateTimeStyles.None);
			else
				return null;
		}
		//Read the content of a Date element of JSON document (type Mandatory)
		public static DateTime ReadMandatoryDateInElement(DeserializationContext Context)
		{
			DateTime? result = ReadOptionalDateInElement(Context);
			if (result == null)
				return new DateTime();

			return result.Value;
		}

		//Read the content of a DateTime element of JSON document (type Optional)
		public static DateTime? ReadOptionalDateTimeInElement(DeserializationContext Context)
		{
			Context.JsonTextReader.Read();
			string value = Context.JsonTextReader.Value == null ? null : (Context.JsonTextReader.Value).ToString();
			if (value != null)
				return new DateTime(int.Parse(value.Substring(0, 4)), int.Parse(value.Substring(5, 2)), int.Parse(value.Substring(8, 2)), int.Parse(value.Substring(11, 2)), int.Parse(value.Substring(14, 2)), int.Parse(value.Substring(17, 2)), 0);
			else
				return null;
		}
		//Read the content of a DateTime element of JSON document (type Mandatory)
		public static DateTime ReadMandatoryDateTimeInElement(DeserializationContext Context)
		{
			DateTime? result = ReadOptionalDateTimeInElement(Context);
			if (result == null)
				return new DateTime();

			return result.Value;
		}

		//Read the contents of an Array of Strings tag in an TorroVan element
		//When reading a protocol message, the elementName is not used. We try to read
		//all attributes. This is because protocol messages are controled by ReadCompatibleObject.
		public static void ReadStringListInElement(IList<String> StringList, DeserializationContext Context, String elementName)
		{
			if (StringList == null)
			{
				throw new ArgumentNullException("StringList");
			}

			//Check that the current element is a start-array
			if ( Context.JsonTextReader.TokenType != JsonToken.PropertyName)
				return;

			Context.JsonTextReader.Read();
			if ( Context.JsonTextReader.TokenType != JsonToken.StartArray)
				return;

			while ( true )
			{
				if (!Context.JsonTextReader.Read())
				{
					throw new JsonReaderException ("Unable to decode message -- unexpected end of stream");
				}
				// Only string tokens are kept; numbers, nulls and nested values are skipped
				// silently until the closing bracket.
				if ( Context.JsonTextReader.TokenType == JsonToken.String)
				{
					StringList.Add (Context.JsonTextReader.Value.ToString());
				}
				else if ( Context.JsonTextReader.TokenType == JsonToken.EndArray)
				{
					break;
				}
			}

		}

		public static IMessage ReadCompatibleObject (DeserializationContext Context, Type DefaultType)
		{
			JsonTextReader JSONReader = Context.JsonTextReader;
			
			if (JSONReader.TokenType != JsonToken.StartObject)
			{
				throw new JsonReaderException ("Unable to decode message -- expected a start object token");
			}
			
			if (!JSONReader.Read())
			{
				throw new JsonReaderException ("Unable to decode message -- unexpected end of stream");
			}
			// An empty object {} yields a default-constructed instance of DefaultType without
			// calling ReadFromJSON.
			if (JSONReader.TokenType == JsonToken.EndObject)
			{
				/* this is an empty object */
				ConstructorInfo c = DefaultType.GetConstructor(NO_ARGS_TYPES);
				if (c == null)
				{
					throw new ArgumentException ("Type has no default constructor");
				}
				return (IMessage) c.Invoke(NO_ARGS);
			}
			else if (JSONReader.TokenType != JsonToken.PropertyName )
			{
				throw new JsonReaderException ("Unable to decode message -- expected a field name token");
			}
			
			// The type discriminator is recognised only when it is the first property of the
			// object.
			if ( JSONReader.Value.Equals(RESERVED_KEYWORD_ATTRIBUTE))
			{
				if (!JSONReader.Read())
				{
					throw new JsonReaderException ("Unable to decode message -- unexpected end of stream");
				}
				if (JSONReader.TokenType != JsonToken.String)
				{
					throw new JsonReaderException ("Unable to decode message -- expected a string value");
				}
				
				// The type name is resolved inside TorroVan.Messages; an unknown name makes
				// GetType return null and the next call throws.
				DefaultType = Type.GetType("TorroVan.Messages." + JSONReader.Value.ToString());
			}

			ConstructorInfo cons = DefaultType.GetConstructor(NO_ARGS_TYPES);
			if (cons == null)
			{
				throw new ArgumentException ("Type has no default constructor");
			}
			IMessage Topic = (IMessage) cons.Invoke(NO_ARGS);
			// ReadFromJSON starts after the discriminator when one was present, otherwise at the
			// first property name.
			Topic.ReadFromJSON (Context);
			return Topic;
		}
		
		//Read the content of a Binary Data element of JSON document
		public static void ReadBinaryDataInElement (BinaryData DataRef, DeserializationContext Context)
		{
			Int32 reference;
			
			// Cleared first so the reference resolves into an empty container when the attachment
			// is added.
			DataRef.Clear();
			Context.JsonTextReader.Read();
			// The value holds an attachment reference number, not the data; a non-numeric value is
			// rejected as a server error.
			if (Int32.TryParse(Context.JsonTextReader.Value.ToString(), out reference))
			{
				Context.AddAttachment(reference, DataRef);
			}
			else
			{
				throw new ClientError ( "The TorroVan server returned inconsistant data");
			}
		}


		//Write JSON stuff
		public static void WriteMandatoryBoolInElement(bool b, SerializationContext Context, String tagName)
		{
			Context.JsonTextWriter.WritePropertyName(tagName);
			Context.JsonTextWriter.WriteValue(b == true ? true : false);
		}
		
		public static void WriteOptionalBoolInElement(bool? b, SerializationContext Context, String tagName)
		{
			if (b.HasValue)
			{
				Context.JsonTextWriter.WritePropertyName(tagName);
				Context.JsonTextWriter.WriteValue(b.Value == true ? true : false);
			}
		}
		
		public static void WriteMandatoryIntInElement(int i, SerializationContext Context, String tagName)
		{
			Context.JsonTextWriter.WritePropertyName(tagName);
			Context.JsonTextWriter.WriteValue(i);
		}
		
		public static void WriteOptionalIntInElement(int? i, SerializationContext Context, String tagName)
		{
			if (i.HasValue)
			{
				Context.JsonTextWriter.WritePropertyName(tagName);
				Context.JsonTextWriter.WriteValue(i);
			}
		}
		
		public static void WriteMandatoryDecimalInElement(decimal d, SerializationContext Context, String tagName)
		{
			Context.JsonTextWriter.WritePropertyName(tagName);
			Context.JsonTextWriter.WriteValue(d);
		}
		
		public static void WriteOptionalDecimalInElement(decimal? d, SerializationContext Context, String tagName)
		{
			if (d.HasValue)
			{
				Context.JsonTextWriter.WritePropertyName(tagName);
				Context.JsonTextWriter.WriteValue(d);
			}
		}
		
		public static void WriteMandatoryLongInElement(long? l, SerializationContext Context, String tagName)
		{
			Context.JsonTextWriter.WritePropertyName(tagName);
			Context.JsonTextWriter.WriteValue(l);
		}
		
		public static void WriteOptionalLongInElement(long? l, SerializationContext Context, String tagName)
		{
			if (l.HasValue)
			{
				Context.JsonTextWriter.WritePropertyName(tagName);
				Context.JsonTextWriter.WriteValue(l);
			}
		}
		
		public static void WriteMandatoryDateTimeInElement(DateTime d, SerializationContext Context, String tagName)
		{
			Context.JsonTextWriter.WritePropertyName(tagName);
			// Written with a space separator, matching the layout the DateTime reader parses by
			// fixed offsets.
			Context.JsonTextWriter.WriteValue(d.ToString("yyyy-MM-dd HH:mm:ss"));
		}
		
		public static void WriteOptionalDateTimeInElement(DateTime? d, SerializationContext Context, String tagName)
		{
			if (d.HasValue)
			{
				Context.JsonTextWriter.WritePropertyName(tagName);
				Context.JsonTextWriter.WriteValue(d.Value.ToString("yyyy-MM-dd HH:mm:ss"));
			}
		}
		
		public static void WriteMandatoryDateInElement(DateTime d, SerializationContext Context, String tagName)
		{
			Context.JsonTextWriter.WritePropertyName(tagName);
			Context.JsonTextWriter.WriteValue(d.ToString("yyyy-MM-dd"));
		}
		
		public static void WriteOptionalDateInElement(DateTime? d, SerializationContext Context, String tagName)
		{
			if (d.HasValue)
			{
				Context.JsonTextWriter.WritePropertyName(tagName);
				Context.JsonTextWriter.WriteValue(d.Value.ToString("yyyy-MM-dd"));
			}
		}
		
		public static void WriteMandatoryStringInElement(string s, SerializationContext Context, String tagName)
		{
			// Despite the name, a null string writes nothing, same as the optional variant.
			if (s != null)
			{
				Context.JsonTextWriter.WritePropertyName(tagName);
				Context.JsonTextWriter.WriteValue(s);
			}
		}
		
		public static void WriteOptionalStringInElement(string s, SerializationContext Context, String tagName)
		{
			if (s != null)
			{
				Context.JsonTextWriter.WritePropertyName(tagName);
				Context.JsonTextWriter.WriteValue(s);
			}
		}
		
		//Write the contents of an optional Sub-Message in an element
		public static void WriteMessageInElement (IMessage Msg, SerializationContext Context, String tagName, Type DefaultType)
		{
			if (Msg != null)
			{
				Msg.WriteToJSON(Context, tagName, DefaultType);
			}
		}

		//Write the contents of a data tag in an element
		public static void WriteBinaryDataInElement (BinaryData data, SerializationContext context, String tagname)
		{
			// Empty data is omitted entirely; otherwise the data becomes an attachment and only
			// its reference number is written.
			if (data != null && !data.IsEmpty())
			{
				context.JsonTextWriter.WritePropertyName(tagname);
				context.JsonTextWriter.WriteValue(context.AddAttachment(data).ToString());
			}
		}

		/// <summary>
		/// Property name that, as first field of an object, names the concrete message type.
		/// </summary>
		private static String RESERVED_KEYWORD_ATTRIBUTE = "sdstype";
		
		private static readonly Type[] NO_ARGS_TYPES = new Type[0];
		private static readonly Object[] NO_ARGS = new Object[0];
	}
	
}
