/*
 * Describes a search filter on workflow tasks and moves it to and from XML and JSON. The filter
 * can match on workflow, node, states, assignee and performer, plus creation, acceptance and
 * completion date ranges, and each of these has a Show flag. Every reader and writer first
 * delegates to MDCObjectSearchFilterBase and then handles this class's own fields in one fixed
 * order, so a tag the base knows never reaches this class. The copy constructor clones the code
 * objects and the list, but the states in the list are shared. computeSimplifiedCopy returns null
 * when no criterion is set, and otherwise returns a lighter copy that shares the code objects and
 * the list.
 */
using TorroVan.LowLevel;
using Newtonsoft.Json;
using ZalmeZa.Tools;
using System;
using System.Collections.Generic;
using System.Xml;

namespace TorroVan.Messages {
[Serializable]
public class MDCObjectSearchFilterOnWorkflowTask : MDCObjectSearchFilterBase {
/// <summary>The workflow of the targeted task.</summary>
public MCode Workflow;
/// <summary>
/// Each Show flag is serialized beside its criterion and copied by the copy constructor, but
/// computeSimplifiedCopy neither consults nor carries any of them.
/// </summary>
public bool ShowWorkflow;

/// <summary>The node of the targeted task.</summary>
public MCode Node;
public bool ShowNode;

/// <summary>
/// States starts as an empty list rather than null, so the writers loop over it without a check and
/// the list readers are handed an existing instance as their target.
/// </summary>
public bool ShowStates;
/// <summary>The states of the targeted task.</summary>
public IList<MState> States = new List<MState>();

/// <summary>The identifier of the person to whom the task is currently assigned.</summary>
public MCode AssignedTo;
public bool ShowAssignedTo;

/// <summary>The identifier of the person who did the current task.</summary>
public MCode DoneBy;
public bool ShowDoneBy;

/// <summary>The minimum creation date of the targeted task.</summary>
public DateTime? MinCreationDate;

/// <summary>The maximum creation date of the targeted task.</summary>
public DateTime? MaxCreationDate;
/// <summary>
/// Each date bound is nullable and goes through the optional date helpers; computeSimplifiedCopy
/// counts a bound as a criterion only when it HasValue.
/// </summary>
public bool ShowCreationDate;

/// <summary>The minimum acceptance date of the targeted task.</summary>
public DateTime? MinAcceptanceDate;

/// <summary>The maximum acceptance date of the targeted task.</summary>
public DateTime? MaxAcceptanceDate;
public bool ShowAcceptanceDate;

/// <summary>The minimum completion date of the targeted task.</summary>
public DateTime? MinCompletionDate;

/// <summary>The maximum completion date of the targeted task.</summary>
public DateTime? MaxCompletionDate;
public bool ShowCompletionDate;

/// <summary>Create a default empty instance of type MDCObjectSearchFilterOnWorkflowTask</summary>
public MDCObjectSearchFilterOnWorkflowTask()
{
// Field initializers have already run here, so States is an empty list and every other field is
// null or false.
InitializeSpecificFields();
}

/// <summary>Copy constructor.</summary> 
public MDCObjectSearchFilterOnWorkflowTask(MDCObjectSearchFilterOnWorkflowTask toCopy) : base(toCopy) 
{
// Each MCode is cloned through Activator using its runtime type and a constructor that takes the
// source instance, so a subclass of MCode stays that subclass; a runtime type without such a
// constructor makes Activator throw, and null stays null.
Workflow = toCopy.Workflow != null ? (MCode)Activator.CreateInstance(toCopy.Workflow.GetType(), new object[] { toCopy.Workflow }) : null;
ShowWorkflow = toCopy.ShowWorkflow;
Node = toCopy.Node != null ? (MCode)Activator.CreateInstance(toCopy.Node.GetType(), new object[] { toCopy.Node }) : null;
ShowNode = toCopy.ShowNode;
// This is a new list holding the same MState references, so adding or removing entries in one
// filter does not touch the other, but the state objects themselves are shared.
States = new List<MState>(toCopy.States);
ShowStates = toCopy.ShowStates;
AssignedTo = toCopy.AssignedTo != null ? (MCode)Activator.CreateInstance(toCopy.AssignedTo.GetType(), new object[] { toCopy.AssignedTo }) : null;
ShowAssignedTo = toCopy.ShowAssignedTo;
DoneBy = toCopy.DoneBy != null ? (MCode)Activator.CreateInstance(toCopy.DoneBy.GetType(), new object[] { toCopy.DoneBy }) : null;
ShowDoneBy = toCopy.ShowDoneBy;
// Nullable dates and bools are value types, so plain assignment copies them fully.
MinCreationDate = toCopy.MinCreationDate;
MaxCreationDate = toCopy.MaxCreationDate;
ShowCreationDate = toCopy.ShowCreationDate;
MinAcceptanceDate = toCopy.MinAcceptanceDate;
MaxAcceptanceDate = toCopy.MaxAcceptanceDate;
ShowAcceptanceDate = toCopy.ShowAcceptanceDate;
MinCompletionDate = toCopy.MinCompletionDate;
MaxCompletionDate = toCopy.MaxCompletionDate;
ShowCompletionDate = toCopy.ShowCompletionDate;
}

/// <summary>Initialize member to their default.</summary>
public override void Initialize()
{
// Base defaults are restored before this class's own, matching the base-first order every reader
// and writer follows.
base.Initialize();
InitializeSpecificFields();
}

/// <summary>Init specific fields only.</summary>
private void InitializeSpecificFields()
{
}

/// <summary>Read message from an XMLTextReader.</summary>
public override void ReadFromXML(DeserializationContext context) 
{
// This is the depth of this element's direct children. For example, with the filter element at
// depth 2 its fields sit at depth 3, and the loop ends at the first node at depth 2 or less, which
// is the filter's end tag.
var currentDepth = context.XmlTextReader.Depth + 1; 
// A self-closing element has neither children nor an end tag, so without this return the loop
// would read on into the parent's content.
if (context.XmlTextReader.IsEmptyElement) return;
while (true)
{
context.XmlTextReader.Read();
// Only direct child elements are dispatched. Deeper nodes, text and children's end tags are read
// past, so the content of an unrecognized child is passed over without further error.
if ((context.XmlTextReader.Depth == currentDepth) && ((context.XmlTextReader.NodeType == XmlNodeType.Element)))
{
// The tag name is pushed so anything reported while reading this child is filed under it; each
// push is matched by the pop below.
context.ErrorBag.PushContext(context.XmlTextReader.Name);
// An unknown tag only adds a warning, and reading carries on with the next sibling.
if (!ReadFromXMLElem(context)) context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
context.ErrorBag.PopContext();
}
else if (context.XmlTextReader.Depth < currentDepth) break;
}
}

protected override bool ReadFromXMLElem(DeserializationContext context) 
{
// Base fields are tried first, so a tag the base class handles never reaches the switch below.
if (base.ReadFromXMLElem(context)) 
{
	return true;
}
switch(context.XmlTextReader.Name)
{
case "workflow":
// MCode is passed as the expected type, the same type the writers compare against when deciding
// whether to add sdstype.
Workflow = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
return true;
case "showWorkflow":
ShowWorkflow = XMLTools.ReadMandatoryBoolInElement(context);
return true;
case "node":
Node = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
return true;
case "showNode":
ShowNode = XMLTools.ReadMandatoryBoolInElement(context);
return true;
case "states":
// States is passed as the target, and items are expected as state elements, the name
// WriteToXMLElem uses for each entry.
ListTools<MState>.ReadListInElement(States, context, "state", typeof(MState));
return true;
case "showStates":
ShowStates = XMLTools.ReadMandatoryBoolInElement(context);
return true;
case "assignedTo":
AssignedTo = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
return true;
case "showAssignedTo":
ShowAssignedTo = XMLTools.ReadMandatoryBoolInElement(context);
return true;
case "doneBy":
DoneBy = (MCode)XMLTools.ReadCompatibleObject(context, typeof(MCode));
return true;
case "showDoneBy":
ShowDoneBy = XMLTools.ReadMandatoryBoolInElement(context);
return true;
case "minCreationDate":
MinCreationDate = XMLTools.ReadOptionalDateTimeInElement(context);
return true;
case "maxCreationDate":
MaxCreationDate = XMLTools.ReadOptionalDateTimeInElement(context);
return true;
case "showCreationDate":
ShowCreationDate = XMLTools.ReadMandatoryBoolInElement(context);
return true;
case "minAcceptanceDate":
MinAcceptanceDate = XMLTools.ReadOptionalDateTimeInElement(context);
return true;
case "maxAcceptanceDate":
MaxAcceptanceDate = XMLTools.ReadOptionalDateTimeInElement(context);
return true;
case "showAcceptanceDate":
ShowAcceptanceDate = XMLTools.ReadMandatoryBoolInElement(context);
return true;
case "minCompletionDate":
MinCompletionDate = XMLTools.ReadOptionalDateTimeInElement(context);
return true;
case "maxCompletionDate":
MaxCompletionDate = XMLTools.ReadOptionalDateTimeInElement(context);
return true;
case "showCompletionDate":
ShowCompletionDate = XMLTools.ReadMandatoryBoolInElement(context);
return true;
}
// False makes ReadFromXML log an unknown-tag warning.
return false;
}

/// <summary>Write message to an XMLTextWriter.</summary>
public override void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
{
// A caller can rename the root element, for example to write this filter under its own field name;
// otherwise the class name is used.
if (rootTagOverride != null) context.XmlTextWriter.WriteStartElement(rootTagOverride);
else context.XmlTextWriter.WriteStartElement("MDCObjectSearchFilterOnWorkflowTask");
// sdstype records the runtime class name only when it differs from the type the caller expects,
// for example when a subclass is written where this type is declared.
if (defaultType != null && !defaultType.Equals(GetType())) context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
WriteToXMLElem(context);
context.XmlTextWriter.WriteEndElement();
}

protected override void WriteToXMLElem(SerializationContext context)
{
// Base fields go first, and the order of the calls below sets the element order in the output.
base.WriteToXMLElem(context);
XMLTools.WriteMessageInElement(Workflow, context, "workflow", typeof(MCode));
XMLTools.WriteMandatoryBoolInElement(ShowWorkflow, context, "showWorkflow");
XMLTools.WriteMessageInElement(Node, context, "node", typeof(MCode));
XMLTools.WriteMandatoryBoolInElement(ShowNode, context, "showNode");
// The states element is always written, as an empty element when the list is empty, with one state
// child per entry.
context.XmlTextWriter.WriteStartElement("states");
foreach (var elem in States) {
elem.WriteToXML(context, "state", typeof(MState));
}
context.XmlTextWriter.WriteEndElement();
XMLTools.WriteMandatoryBoolInElement(ShowStates, context, "showStates");
XMLTools.WriteMessageInElement(AssignedTo, context, "assignedTo", typeof(MCode));
XMLTools.WriteMandatoryBoolInElement(ShowAssignedTo, context, "showAssignedTo");
XMLTools.WriteMessageInElement(DoneBy, context, "doneBy", typeof(MCode));
XMLTools.WriteMandatoryBoolInElement(ShowDoneBy, context, "showDoneBy");
XMLTools.WriteOptionalDateTimeInElement(MinCreationDate, context, "minCreationDate");
XMLTools.WriteOptionalDateTimeInElement(MaxCreationDate, context, "maxCreationDate");
XMLTools.WriteMandatoryBoolInElement(ShowCreationDate, context, "showCreationDate");
XMLTools.WriteOptionalDateTimeInElement(MinAcceptanceDate, context, "minAcceptanceDate");
XMLTools.WriteOptionalDateTimeInElement(MaxAcceptanceDate, context, "maxAcceptanceDate");
XMLTools.WriteMandatoryBoolInElement(ShowAcceptanceDate, context, "showAcceptanceDate");
XMLTools.WriteOptionalDateTimeInElement(MinCompletionDate, context, "minCompletionDate");
XMLTools.WriteOptionalDateTimeInElement(MaxCompletionDate, context, "maxCompletionDate");
XMLTools.WriteMandatoryBoolInElement(ShowCompletionDate, context, "showCompletionDate");
}

/// <summary>Write message to Json.</summary>
public override void WriteToJSON(SerializationContext context, Type defaultType)
{
// This overload writes an unnamed object, the form used for array items such as each state in
// WriteToJSONElem.
context.JsonTextWriter.WriteStartObject();
if (defaultType != null && !defaultType.Equals(GetType())) 
{
context.JsonTextWriter.WritePropertyName("sdstype");
context.JsonTextWriter.WriteValue(GetType().Name);
}
WriteToJSONElem(context);
context.JsonTextWriter.WriteEndObject();
}

/// <summary>Write message to Json.</summary>
public override void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
{
// This overload writes a property name before the object, so it fits inside an enclosing object.
if (rootTagOverride != null) context.JsonTextWriter.WritePropertyName(rootTagOverride);
else context.JsonTextWriter.WritePropertyName("MDCObjectSearchFilterOnWorkflowTask");
context.JsonTextWriter.WriteStartObject();
if (defaultType != null && !defaultType.Equals(GetType())) 
{
context.JsonTextWriter.WritePropertyName("sdstype");
context.JsonTextWriter.WriteValue(GetType().Name);
}
WriteToJSONElem(context);
context.JsonTextWriter.WriteEndObject();
}

protected override void WriteToJSONElem(SerializationContext context)
{
base.WriteToJSONElem(context);
JSONTools.WriteMessageInElement(Workflow, context, "workflow", typeof(MCode));
JSONTools.WriteMandatoryBoolInElement(ShowWorkflow, context, "showWorkflow");
JSONTools.WriteMessageInElement(Node, context, "node", typeof(MCode));
JSONTools.WriteMandatoryBoolInElement(ShowNode, context, "showNode");
// The states array is always written, even when it is empty, and each entry goes through the
// unnamed-object overload.
context.JsonTextWriter.WritePropertyName("states");
context.JsonTextWriter.WriteStartArray();
foreach (var elem in States) {
elem.WriteToJSON(context, typeof(MState));
}
context.JsonTextWriter.WriteEndArray();
JSONTools.WriteMandatoryBoolInElement(ShowStates, context, "showStates");
JSONTools.WriteMessageInElement(AssignedTo, context, "assignedTo", typeof(MCode));
JSONTools.WriteMandatoryBoolInElement(ShowAssignedTo, context, "showAssignedTo");
JSONTools.WriteMessageInElement(DoneBy, context, "doneBy", typeof(MCode));
JSONTools.WriteMandatoryBoolInElement(ShowDoneBy, context, "showDoneBy");
JSONTools.WriteOptionalDateTimeInElement(MinCreationDate, context, "minCreationDate");
JSONTools.WriteOptionalDateTimeInElement(MaxCreationDate, context, "maxCreationDate");
JSONTools.WriteMandatoryBoolInElement(ShowCreationDate, context, "showCreationDate");
JSONTools.WriteOptionalDateTimeInElement(MinAcceptanceDate, context, "minAcceptanceDate");
JSONTools.WriteOptionalDateTimeInElement(MaxAcceptanceDate, context, "maxAcceptanceDate");
JSONTools.WriteMandatoryBoolInElement(ShowAcceptanceDate, context, "showAcceptanceDate");
JSONTools.WriteOptionalDateTimeInElement(MinCompletionDate, context, "minCompletionDate");
JSONTools.WriteOptionalDateTimeInElement(MaxCompletionDate, context, "maxCompletionDate");
JSONTools.WriteMandatoryBoolInElement(ShowCompletionDate, context, "showCompletionDate");
}

/// <summary>Read message from Json.</summary>
public override void ReadFromJSON(DeserializationContext context) 
{
// Runs until this object's closing token, so the reader must already be inside the object; each
// property name is dispatched and the loop then steps forward one token.
while (context.JsonTextReader.TokenType != JsonToken.EndObject) 
{
if (context.JsonTextReader.TokenType == JsonToken.PropertyName) 
{
// Skip on a property name passes over its whole value, so an unknown property holding a nested
// object or array does not derail the loop.
if (!ReadFromJSONElem(context)) context.JsonTextReader.Skip();
}
context.JsonTextReader.Read();
}
}

protected override bool ReadFromJSONElem(DeserializationContext context) 
{
if (base.ReadFromJSONElem(context)) 
{
	return true;
}
// On a property-name token, Value holds the name.
switch(context.JsonTextReader.Value.ToString())
{
case "workflow":
// For code objects the reader is first moved from the property name onto the value, whereas the
// bool, date and list helpers are called while the reader is still on the property name.
context.JsonTextReader.Read();
Workflow = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
return true;
case "showWorkflow":
ShowWorkflow = JSONTools.ReadMandatoryBoolInElement(context);
return true;
case "node":
context.JsonTextReader.Read();
Node = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
return true;
case "showNode":
ShowNode = JSONTools.ReadMandatoryBoolInElement(context);
return true;
case "states":
ListTools<MState>.ReadListInJsonElement(States, context, "state", typeof(MState));
return true;
case "showStates":
ShowStates = JSONTools.ReadMandatoryBoolInElement(context);
return true;
case "assignedTo":
context.JsonTextReader.Read();
AssignedTo = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
return true;
case "showAssignedTo":
ShowAssignedTo = JSONTools.ReadMandatoryBoolInElement(context);
return true;
case "doneBy":
context.JsonTextReader.Read();
DoneBy = (MCode)JSONTools.ReadCompatibleObject(context, typeof(MCode));
return true;
case "showDoneBy":
ShowDoneBy = JSONTools.ReadMandatoryBoolInElement(context);
return true;
case "minCreationDate":
MinCreationDate = JSONTools.ReadOptionalDateTimeInElement(context);
return true;
case "maxCreationDate":
MaxCreationDate = JSONTools.ReadOptionalDateTimeInElement(context);
return true;
case "showCreationDate":
ShowCreationDate = JSONTools.ReadMandatoryBoolInElement(context);
return true;
case "minAcceptanceDate":
MinAcceptanceDate = JSONTools.ReadOptionalDateTimeInElement(context);
return true;
case "maxAcceptanceDate":
MaxAcceptanceDate = JSONTools.ReadOptionalDateTimeInElement(context);
return true;
case "showAcceptanceDate":
ShowAcceptanceDate = JSONTools.ReadMandatoryBoolInElement(context);
return true;
case "minCompletionDate":
MinCompletionDate = JSONTools.ReadOptionalDateTimeInElement(context);
return true;
case "maxCompletionDate":
MaxCompletionDate = JSONTools.ReadOptionalDateTimeInElement(context);
return true;
case "showCompletionDate":
ShowCompletionDate = JSONTools.ReadMandatoryBoolInElement(context);
return true;
}
// False makes ReadFromJSON skip the property's value.
return false;
}

/// <summary>
/// Returns null when no criterion is set: no workflow, node, assignee or performer, no states (null
/// or empty) and none of the six date bounds. Otherwise it returns a new filter that shares the
/// same MCode objects and States list, with every Show flag and all base-class fields left at their
/// defaults. For example, a filter with only ShowNode true yields null, and one with only
/// MinCreationDate set yields a copy holding just that date.
/// </summary>
public override MDCObjectSearchFilterBase computeSimplifiedCopy ()
{
	if (Workflow==null && Node==null)
	{
		// States is checked for null as well, since it is a public field that can be reassigned.
		if (States==null || States.Count==0)
		{
			if (AssignedTo==null && DoneBy==null && !MinCreationDate.HasValue
				&& !MaxCreationDate.HasValue && !MinAcceptanceDate.HasValue
				&& !MaxAcceptanceDate.HasValue && !MinCompletionDate.HasValue
				&& !MaxCompletionDate.HasValue)
			{
				return null;
			}
		}
	}
	return new MDCObjectSearchFilterOnWorkflowTask
	{
		Workflow=Workflow,
		Node=Node,
		States=States,
		AssignedTo=AssignedTo,
		DoneBy=DoneBy,
		MinCreationDate=MinCreationDate,
		MaxCreationDate=MaxCreationDate,
		MinAcceptanceDate=MinAcceptanceDate,
		MaxAcceptanceDate=MaxAcceptanceDate,
		MinCompletionDate=MinCompletionDate,
		MaxCompletionDate=MaxCompletionDate
	};
}

}
}
