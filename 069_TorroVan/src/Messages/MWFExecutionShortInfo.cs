/*
 * Holds one execution's summary and moves it between object, XML and JSON forms. The summary is
 * made of identifying codes, a state, three dates, a starting user, the target object, an
 * attribute list and a form. WriteToXML and WriteToJSON open the element or object, mark the
 * runtime type when it differs from the expected one, and hand the fields to the virtual
 * WriteToXMLElem and WriteToJSONElem. The read methods loop over child tags or properties and pass
 * each one to the virtual ReadFromXMLElem or ReadFromJSONElem. Subclasses extend these Elem
 * methods by calling the base version first, so these fields lead in output and in name lookup.
 */
using System;
using System.Xml;
using ZalmeZa.Tools;
using TorroVan.LowLevel;
using System.Collections.Generic;
using Newtonsoft.Json;
using System.Linq;

namespace TorroVan.Messages {
	[Serializable]
	public class MWFExecutionShortInfo : IMessage {
		public MCode Id;
		public MCode Graph;
		public MCode ParentToken;
		public MState State;
		/// <summary>
		/// CreationDate is not nullable and goes through the mandatory date helpers. StartDate and
		/// EndDate may be null and use the optional ones.
		/// </summary>
		public DateTime CreationDate;
		public DateTime? StartDate;
		public DateTime? EndDate;
		public MCode StartUser;
		public MCode ObjectId;
		public MCode ObjectType;
		/// <summary>
		/// The list starts empty, so writing always emits an attributes wrapper, even when none was
		/// read.
		/// </summary>
		public IList<MWFAttribute> Attributes = new List<MWFAttribute>();
		public MWFForm Form;
		public MWFExecutionShortInfo() {
			InitializeSpecificFields();
		}

		/// <summary>
		/// Each object field is copied by building a new instance of its runtime type through a
		/// constructor that takes the old instance, so a subclass value keeps its subclass. If that
		/// type has no such constructor, Activator throws MissingMethodException. Null fields stay
		/// null, and the dates are value types copied as they are. The attribute list is a new list
		/// that holds the same attribute objects as the source.
		/// </summary>
		public MWFExecutionShortInfo(MWFExecutionShortInfo toCopy) {
			this.Id = (toCopy.Id != null) ? ((MCode)Activator.CreateInstance(toCopy.Id.GetType(), new object[] {toCopy.Id})) : null;
			this.Graph = (toCopy.Graph != null) ? ((MCode)Activator.CreateInstance(toCopy.Graph.GetType(), new object[] {toCopy.Graph})) : null;
			this.ParentToken = (toCopy.ParentToken != null) ? ((MCode)Activator.CreateInstance(toCopy.ParentToken.GetType(), new object[] {toCopy.ParentToken})) : null;
			this.State = (toCopy.State != null) ? ((MState)Activator.CreateInstance(toCopy.State.GetType(), new object[] {toCopy.State})) : null;
			this.CreationDate = toCopy.CreationDate;
			this.StartDate = toCopy.StartDate;
			this.EndDate = toCopy.EndDate;
			this.StartUser = (toCopy.StartUser != null) ? ((MCode)Activator.CreateInstance(toCopy.StartUser.GetType(), new object[] {toCopy.StartUser})) : null;
			this.ObjectId = (toCopy.ObjectId != null) ? ((MCode)Activator.CreateInstance(toCopy.ObjectId.GetType(), new object[] {toCopy.ObjectId})) : null;
			this.ObjectType = (toCopy.ObjectType != null) ? ((MCode)Activator.CreateInstance(toCopy.ObjectType.GetType(), new object[] {toCopy.ObjectType})) : null;
			this.Attributes = new List<MWFAttribute>(toCopy.Attributes);
			this.Form = (toCopy.Form != null) ? ((MWFForm)Activator.CreateInstance(toCopy.Form.GetType(), new object[] {toCopy.Form})) : null;
		}


		/// <summary>
		/// Reruns only this class's private hook. Subclasses override Initialize and call this
		/// first.
		/// </summary>
		public virtual void Initialize() {
			InitializeSpecificFields();
		}

		private void InitializeSpecificFields() {
		}

		/// <summary>
		/// Example: a container at depth 0 gives initialDepth 1, so only its direct child elements
		/// are dispatched. Deeper nodes inside a child are read past without action, and the first
		/// node shallower than 1, the container's end tag, ends the loop.
		/// </summary>
		public virtual void ReadFromXML(DeserializationContext context) {
			int initialDepth = context.XmlTextReader.Depth + 1;
			// A self-closing container has no children and no end tag, so reading on would walk
			// into its following siblings.
			if (context.XmlTextReader.IsEmptyElement) {
				return;
			}
			while (true) {
				context.XmlTextReader.Read();
				if ((context.XmlTextReader.Depth == initialDepth) &&
					(context.XmlTextReader.NodeType == XmlNodeType.Element)) {
					context.ErrorBag.PushContext(context.XmlTextReader.Name);
					// An unrecognised tag only adds a warning under its own name pushed as
					// context. Its contents lie deeper than initialDepth and are stepped over by
					// the loop.
					if (!this.ReadFromXMLElem(context)) {
						context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
					}
					context.ErrorBag.PopContext();
				} else if (context.XmlTextReader.Depth < initialDepth) {
					break;
				}
			}
		}

		/// <summary>
		/// Returns false for names this class does not own, which lets the caller log the warning.
		/// Subclasses try this first and fall back to their own names. Dates use the mandatory or
		/// optional helpers to match their nullability, and the attributes list is passed in rather
		/// than replaced.
		/// </summary>
		protected virtual bool ReadFromXMLElem(DeserializationContext context) {
			switch(context.XmlTextReader.Name) {
				case "id" : {
					this.Id = (MCode) ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context,typeof(MCode));
					return true;
				}
				case "graph" : {
					this.Graph = (MCode) ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context,typeof(MCode));
					return true;
				}
				case "parentToken" : {
					this.ParentToken = (MCode) ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context,typeof(MCode));
					return true;
				}
				case "state" : {
					this.State = (MState) ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context,typeof(MState));
					return true;
				}
				case "creationDate" : {
					this.CreationDate = ZalmeZa.Tools.XMLTools.ReadMandatoryDateTimeInElement(context);
					return true;
				}
				case "startDate" : {
					this.StartDate = ZalmeZa.Tools.XMLTools.ReadOptionalDateTimeInElement(context);
					return true;
				}
				case "endDate" : {
					this.EndDate = ZalmeZa.Tools.XMLTools.ReadOptionalDateTimeInElement(context);
					return true;
				}
				case "startUser" : {
					this.StartUser = (MCode) ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context,typeof(MCode));
					return true;
				}
				case "objectId" : {
					this.ObjectId = (MCode) ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context,typeof(MCode));
					return true;
				}
				case "objectType" : {
					this.ObjectType = (MCode) ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context,typeof(MCode));
					return true;
				}
				case "attributes" : {
					ListTools<MWFAttribute>.ReadListInElement(this.Attributes, context, "attribute", typeof(MWFAttribute));
					return true;
				}
				case "form" : {
					this.Form = (MWFForm) ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context,typeof(MWFForm));
					return true;
				}
				default: {
					return false;
				}
			}
		}

		/// <summary>
		/// The runtime type name is written into sdstype only when defaultType is given and differs
		/// from it. A null defaultType never writes it.
		/// </summary>
		public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType) {
			if (rootTagOverride != null) {
				context.XmlTextWriter.WriteStartElement(rootTagOverride);
			} else {
				context.XmlTextWriter.WriteStartElement("MWFExecutionShortInfo");
			}
			if ((defaultType != null) && (!defaultType.Equals(this.GetType()))) {
				context.XmlTextWriter.WriteAttributeString("sdstype", this.GetType().Name);
			}
			this.WriteToXMLElem(context);
			context.XmlTextWriter.WriteEndElement();
		}

		/// <summary>
		/// The call order fixes the output order: codes and state, the three dates, the user and
		/// object codes, the attributes wrapper with one attribute element per item, then the form.
		/// Subclass fields are written after all of these.
		/// </summary>
		protected virtual void WriteToXMLElem(SerializationContext context) {
			ZalmeZa.Tools.XMLTools.WriteMessageInElement(this.Id, context, "id", typeof(MCode));
			ZalmeZa.Tools.XMLTools.WriteMessageInElement(this.Graph, context, "graph", typeof(MCode));
			ZalmeZa.Tools.XMLTools.WriteMessageInElement(this.ParentToken, context, "parentToken", typeof(MCode));
			ZalmeZa.Tools.XMLTools.WriteMessageInElement(this.State, context, "state", typeof(MState));
			ZalmeZa.Tools.XMLTools.WriteMandatoryDateTimeInElement(this.CreationDate, context, "creationDate");
			ZalmeZa.Tools.XMLTools.WriteOptionalDateTimeInElement(this.StartDate, context, "startDate");
			ZalmeZa.Tools.XMLTools.WriteOptionalDateTimeInElement(this.EndDate, context, "endDate");
			ZalmeZa.Tools.XMLTools.WriteMessageInElement(this.StartUser, context, "startUser", typeof(MCode));
			ZalmeZa.Tools.XMLTools.WriteMessageInElement(this.ObjectId, context, "objectId", typeof(MCode));
			ZalmeZa.Tools.XMLTools.WriteMessageInElement(this.ObjectType, context, "objectType", typeof(MCode));
			context.XmlTextWriter.WriteStartElement("attributes");
			foreach (MWFAttribute val in this.Attributes) {
				val.WriteToXML(context, "attribute", typeof(MWFAttribute));
			}
			context.XmlTextWriter.WriteEndElement();
			ZalmeZa.Tools.XMLTools.WriteMessageInElement(this.Form, context, "form", typeof(MWFForm));
		}
		/// <summary>
		/// Writes an unnamed object, as an array element needs, and used for each attribute in
		/// WriteToJSONElem. The overload below writes a property name first, so it must be called
		/// while an enclosing object is open.
		/// </summary>
		public virtual void WriteToJSON(SerializationContext context, Type defaultType) {
			context.JsonTextWriter.WriteStartObject();
			if ((defaultType != null) && (!defaultType.Equals(this.GetType()))) {
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			this.WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}


		public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType) {
			if (rootTagOverride != null) {
				context.JsonTextWriter.WritePropertyName(rootTagOverride);
			} else {
				context.JsonTextWriter.WritePropertyName("MWFExecutionShortInfo");
			}
			context.JsonTextWriter.WriteStartObject();
			if ((defaultType != null) && (!defaultType.Equals(this.GetType()))) {
				context.JsonTextWriter.WritePropertyName("sdstype");
				context.JsonTextWriter.WriteValue(this.GetType().Name);
			}
			this.WriteToJSONElem(context);
			context.JsonTextWriter.WriteEndObject();
		}

		/// <summary>
		/// The order matches the XML writer. Attributes become a JSON array whose items are unnamed
		/// objects from the two-argument WriteToJSON.
		/// </summary>
		protected virtual void WriteToJSONElem(SerializationContext context) {
			ZalmeZa.Tools.JSONTools.WriteMessageInElement(this.Id, context, "id", typeof(MCode));
			ZalmeZa.Tools.JSONTools.WriteMessageInElement(this.Graph, context, "graph", typeof(MCode));
			ZalmeZa.Tools.JSONTools.WriteMessageInElement(this.ParentToken, context, "parentToken", typeof(MCode));
			ZalmeZa.Tools.JSONTools.WriteMessageInElement(this.State, context, "state", typeof(MState));
			ZalmeZa.Tools.JSONTools.WriteMandatoryDateTimeInElement(this.CreationDate, context, "creationDate");
			ZalmeZa.Tools.JSONTools.WriteOptionalDateTimeInElement(this.StartDate, context, "startDate");
			ZalmeZa.Tools.JSONTools.WriteOptionalDateTimeInElement(this.EndDate, context, "endDate");
			ZalmeZa.Tools.JSONTools.WriteMessageInElement(this.StartUser, context, "startUser", typeof(MCode));
			ZalmeZa.Tools.JSONTools.WriteMessageInElement(this.ObjectId, context, "objectId", typeof(MCode));
			ZalmeZa.Tools.JSONTools.WriteMessageInElement(this.ObjectType, context, "objectType", typeof(MCode));
			context.JsonTextWriter.WritePropertyName("attributes");
			context.JsonTextWriter.WriteStartArray();
			foreach (MWFAttribute val in this.Attributes) {
				val.WriteToJSON(context, typeof(MWFAttribute));
			}
			context.JsonTextWriter.WriteEndArray();
			ZalmeZa.Tools.JSONTools.WriteMessageInElement(this.Form, context, "form", typeof(MWFForm));
		}

		/// <summary>
		/// Stops at the EndObject of the current object. A reader on StartObject reaches the first
		/// property through the Read at the bottom. A property no level recognises is skipped
		/// together with its whole value.
		/// </summary>
		public virtual void ReadFromJSON(DeserializationContext context) {
			while (context.JsonTextReader.TokenType != JsonToken.EndObject) {
				if (context.JsonTextReader.TokenType == JsonToken.PropertyName) {
					if (!this.ReadFromJSONElem(context)) {
						context.JsonTextReader.Skip();
					}
				}
				context.JsonTextReader.Read();
			}
		}

		/// <summary>
		/// Object-valued properties call Read to move from the property name onto the value before
		/// ReadCompatibleObject. The date and list helpers are handed the reader still on the
		/// property name. After a true return the caller's loop calls Read, so each branch has to
		/// leave the reader on the last token of what it consumed.
		/// </summary>
		protected virtual bool ReadFromJSONElem(DeserializationContext context) {
			// On a PropertyName token, Value holds the key, so this switches on the JSON property
			// name.
			switch(context.JsonTextReader.Value.ToString()) {
				case "id" : {
					context.JsonTextReader.Read();
					this.Id = (MCode) ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				}
				case "graph" : {
					context.JsonTextReader.Read();
					this.Graph = (MCode) ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				}
				case "parentToken" : {
					context.JsonTextReader.Read();
					this.ParentToken = (MCode) ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				}
				case "state" : {
					context.JsonTextReader.Read();
					this.State = (MState) ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MState));
					return true;
				}
				case "creationDate" : {
					this.CreationDate = ZalmeZa.Tools.JSONTools.ReadMandatoryDateTimeInElement(context);
					return true;
				}
				case "startDate" : {
					this.StartDate = ZalmeZa.Tools.JSONTools.ReadOptionalDateTimeInElement(context);
					return true;
				}
				case "endDate" : {
					this.EndDate = ZalmeZa.Tools.JSONTools.ReadOptionalDateTimeInElement(context);
					return true;
				}
				case "startUser" : {
					context.JsonTextReader.Read();
					this.StartUser = (MCode) ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				}
				case "objectId" : {
					context.JsonTextReader.Read();
					this.ObjectId = (MCode) ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				}
				case "objectType" : {
					context.JsonTextReader.Read();
					this.ObjectType = (MCode) ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MCode));
					return true;
				}
				case "attributes" : {
					ListTools<MWFAttribute>.ReadListInJsonElement(this.Attributes, context, "attribute", typeof(MWFAttribute));
					return true;
				}
				case "form" : {
					context.JsonTextReader.Read();
					this.Form = (MWFForm) ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MWFForm));
					return true;
				}
				default: {
					return false;
				}
			}
		}
	}
}
