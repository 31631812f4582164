/*
 * Copies, initializes and converts an access-control role entry to and from XML and JSON. The
 * entry pairs a role code with a target, described by a type string and either an expression or a
 * code. The two MCode fields are handled as nested polymorphic messages. Copying rebuilds them
 * through their runtime type, and reading uses ReadCompatibleObject so that any subclass of MCode
 * can be restored. The string fields are handled like those of the other messages. The public read
 * and write methods drive the loops, and the protected Elem methods deal with the individual
 * fields.
 */
using System;

using ZalmeZa;
using ZalmeZa.Tools;
using TorroVan.LowLevel;

using System.Xml;
using Newtonsoft.Json;
namespace TorroVan.Messages {
	[Serializable]
	public partial class MActionACLRole : IMessage{
		public MActionACLRole()
			{
				InitializeSpecificFields();
			}

		/// <summary>
		/// Activator.CreateInstance calls the constructor of the runtime type that takes that same
		/// object, so a Role that is a subclass of MCode stays that subclass in the copy. If that
		/// type lacks a constructor that fits, it throws MissingMethodException. Null fields stay
		/// null.
		/// </summary>
		public MActionACLRole(MActionACLRole toCopy)
			{
				Role = (toCopy.Role != null ? (MCode)Activator.CreateInstance(toCopy.Role.GetType(), toCopy.Role) : null);
				TargetType = toCopy.TargetType;
				TargetExpression = toCopy.TargetExpression;
				TargetCode = (toCopy.TargetCode != null ? (MCode)Activator.CreateInstance(toCopy.TargetCode.GetType(), toCopy.TargetCode) : null);
			}

		public virtual void Initialize()
			{
				InitializeSpecificFields();
			}
		private void InitializeSpecificFields()
			{
				
			}
		public virtual void ReadFromXML(DeserializationContext context)
			{
				// Depth is taken before anything is read, so it marks the level of this element's
				// direct children.
				int depth = context.XmlTextReader.Depth + 1;
				if (context.XmlTextReader.IsEmptyElement) return;

				while (true)
					{
						context.XmlTextReader.Read();
						
						if (context.XmlTextReader.Depth == depth && context.XmlTextReader.NodeType == XmlNodeType.Element)
							{
								context.ErrorBag.PushContext(context.XmlTextReader.Name);
								if (!ReadFromXMLElem(context)) context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
								context.ErrorBag.PopContext();
							} else if (context.XmlTextReader.Depth < depth) break;
					} // while
			}
		protected virtual bool ReadFromXMLElem(DeserializationContext context)
			{
				switch(context.XmlTextReader.Name)
					{
						case "role":
							// ReadCompatibleObject is given MCode as the expected type, and the
							// cast requires the result to be an MCode or one of its subclasses.
							Role = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
							return true;
						case "targetType":
							TargetType = XMLTools.ReadMandatoryStringInElement(context);
							return true;
						case "targetExpression":
							TargetExpression = XMLTools.ReadOptionalStringInElement(context);
							return true;
						case "targetCode":
							TargetCode = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
							return true;
					}
				return false;
			}
		public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType) 
			{
				if (rootTagOverride != null) context.XmlTextWriter.WriteStartElement(rootTagOverride); 
				else context.XmlTextWriter.WriteStartElement("MActionACLRole");

				// With this attribute, a nested reader given only the declared type can tell which
				// subclass to build.
				if (defaultType != null && !defaultType.Equals(GetType())) context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
				WriteToXMLElem(context);
				context.XmlTextWriter.WriteEndElement();
			}
		protected virtual void WriteToXMLElem(SerializationContext context)
			{
				
				// MCode is passed as the declared type, so the nested code gets an sdstype marker
				// only when it is a subclass of MCode.
				XMLTools.WriteMessageInElement(Role, context, "role", typeof(MCode));
				XMLTools.WriteMandatoryStringInElement(TargetType, context, "targetType");
				XMLTools.WriteOptionalStringInElement(TargetExpression, context, "targetExpression");
				XMLTools.WriteMessageInElement(TargetCode, context, "targetCode", typeof(MCode));
			}
		public virtual void WriteToJSON(SerializationContext context, Type defaultType)
			{
				context.JsonTextWriter.WriteStartObject();
				if (defaultType != null && !defaultType.Equals(GetType()))
					{
						context.JsonTextWriter.WritePropertyName("sdstype");
						context.JsonTextWriter.WriteValue(GetType().Name);
					}
				WriteToJSONElem(context);
				context.JsonTextWriter.WriteEndObject();
			}
		public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
			{
				if (rootTagOverride != null) context.JsonTextWriter.WritePropertyName(rootTagOverride); 
				else context.JsonTextWriter.WritePropertyName("MActionACLRole");

				// The object is opened only after the property name above, as a JSON writer
				// requires a name before each value inside an object.
				context.JsonTextWriter.WriteStartObject();
				if (defaultType != null && !defaultType.Equals(GetType()))
					{
						context.JsonTextWriter.WritePropertyName("sdstype");
						context.JsonTextWriter.WriteValue(GetType().Name);
					}
				WriteToJSONElem(context);
				context.JsonTextWriter.WriteEndObject();
			}
		protected virtual void WriteToJSONElem(SerializationContext context)
			{
				
				// The object fields are written the same way as in the XML writer, declared type
				// included, so both formats record the subclass the same way.
				JSONTools.WriteMessageInElement(Role, context, "role", typeof(MCode));
				JSONTools.WriteMandatoryStringInElement(TargetType, context, "targetType");
				JSONTools.WriteOptionalStringInElement(TargetExpression, context, "targetExpression");
				JSONTools.WriteMessageInElement(TargetCode, context, "targetCode", typeof(MCode));
			}
		public virtual void ReadFromJSON(DeserializationContext context) 
			{
				// Each property name is dispatched; when a handler does not claim it, Skip moves
				// over its value so that the following Read does not mistake value tokens for
				// property names.
				while (context.JsonTextReader.TokenType != JsonToken.EndObject) 
					{
						if (context.JsonTextReader.TokenType == JsonToken.PropertyName) 
							{
								if (!ReadFromJSONElem(context)) context.JsonTextReader.Skip();
							}
						context.JsonTextReader.Read();
					}
			}
		protected virtual bool ReadFromJSONElem(DeserializationContext context)
			{
				switch(context.JsonTextReader.Value.ToString())
					{
						case "role":
							// For the nested code, the reader is first moved from the property
							// name onto the value, then ReadCompatibleObject is called. The string
							// helpers below are called with the reader still on the name.
							context.JsonTextReader.Read();
							Role = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
							return true;
						case "targetType":
							TargetType = JSONTools.ReadMandatoryStringInElement(context);
							return true;
						case "targetExpression":
							TargetExpression = JSONTools.ReadOptionalStringInElement(context);
							return true;
						case "targetCode":
							// Same step as for role: advance onto the nested object before it is
							// read.
							context.JsonTextReader.Read();
							TargetCode = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
							return true;
					}
				return false;
			}
	}
}
