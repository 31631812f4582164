/*
 * Holds the settings of one task type and carries them to and from XML and JSON. The public fields
 * hold localized labels and descriptions, code lists for users, groups, supervisors and creators,
 * a distribution mode string, boolean flags for operator, supervisor and creator on actions such
 * as reassign, reject, split or delete, two action decisions, task type lists, display settings,
 * optional alert levels and scripting options. A copy constructor duplicates an instance field by
 * field. WriteToXML and the two WriteToJSON overloads open an element or object, add an sdstype
 * marker when the runtime type differs from the expected one, and leave field output to
 * WriteToXMLElem or WriteToJSONElem. ReadFromXML and ReadFromJSON walk the reader over one object
 * and hand each child name to ReadFromXMLElem or ReadFromJSONElem, which map names back to fields,
 * so the names used by readers and writers must match for a round trip.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using TorroVan.LowLevel;

namespace TorroVan.Messages
{
    /// <summary>
    /// All state lives in public fields, and five members must each list every field: the copy
    /// constructor, ReadFromXMLElem, WriteToXMLElem, ReadFromJSONElem and WriteToJSONElem. A field
    /// that one of them leaves out keeps its initializer value in a copy, or is dropped from the
    /// output, or is never read back.
    /// </summary>
    [Serializable]
    public class MTaskTypeData : IMessage
    {
        /// <summary>
        /// The three distribution mode codes are static readonly strings rather than const, so code
        /// in other assemblies reads them from this type at run time. Nothing in this class checks
        /// DistributionMode against them: both readers store whichever string the input holds.
        /// </summary>
        public static readonly string DISTRIBUTIONMODE_FREE = "FR";
        public static readonly string DISTRIBUTIONMODE_USER_MANDATORY = "UM";
        /// <summary>
        /// C# runs static field initializers in textual order, so these three strings are set
        /// before ALL_DISTRIBUTIONMODE copies them into its array; declaring the array above them
        /// would fill it with nulls. The array field is readonly, but any caller can still
        /// overwrite its elements.
        /// </summary>
        public static readonly string DISTRIBUTIONMODE_USER_FORBIDDEN = "UF";
        /// <summary>
        /// List of all available DistributionMode
        /// </summary>
        public static readonly string[] ALL_DISTRIBUTIONMODE =
            {
                DISTRIBUTIONMODE_FREE,
                DISTRIBUTIONMODE_USER_MANDATORY,
                DISTRIBUTIONMODE_USER_FORBIDDEN
            };

        /// <summary>
        /// Each list field starts as an empty List, so a new instance can be written at once. The
        /// writers run foreach over these fields directly, so setting one to null makes
        /// WriteToXMLElem and WriteToJSONElem throw a NullReferenceException, and the copy
        /// constructor throw an ArgumentNullException from the List constructor.
        /// </summary>
        public IList<MLocalizedDescription> Labels = new List<MLocalizedDescription>();

        public IList<MLocalizedDescription> Descriptions = new List<MLocalizedDescription>();

        /// <summary>
        /// A single code, null by default. Unlike the lists it is written through
        /// WriteMessageInElement and read through ReadCompatibleObject with MCode as the expected
        /// type, and the copy constructor builds a new object for it instead of sharing the
        /// source's.
        /// </summary>
        public MCode Operator;

        /// <summary>
        /// Users, Groups, Supervisors, SupervisorGroups, Creators and CreatorGroups are written as
        /// wrapper elements holding item elements named user, group, supervisor, supervisorGroup,
        /// supervisor and creatorGroup. Creators reuses the supervisor item name in WriteToXMLElem,
        /// ReadFromXMLElem and ReadFromJSONElem, so a change to that name must be made in all
        /// three.
        /// </summary>
        public IList<MCode> Users = new List<MCode>();

        public IList<MCode> Groups = new List<MCode>();

        public IList<MCode> Supervisors = new List<MCode>();

        public IList<MCode> SupervisorGroups = new List<MCode>();

        public IList<MCode> Creators = new List<MCode>();

        public IList<MCode> CreatorGroups = new List<MCode>();

        /// <summary>
        /// Typed as a free string with no tie to the DISTRIBUTIONMODE_ codes in the code shown. It
        /// is null on a new instance, and the writers pass it as it stands to
        /// WriteMandatoryStringInElement.
        /// </summary>
        public string DistributionMode;

        /// <summary>
        /// The boolean flags come in triples of operator, supervisor and creator for one action:
        /// reassign, unassign, reject, terminate, transfer, split, diffuse, and further down
        /// cancel, archive and delete. All start false, are copied by value in the copy
        /// constructor, and each writer calls a bool helper for every flag whatever its value.
        /// </summary>
        public bool CanOperatorReassign;

        public bool CanSupervisorReassign;

        public bool CanCreatorReassign;

        public bool CanOperatorUnassign;

        public bool CanSupervisorUnassign;

        public bool CanCreatorUnassign;

        public bool CanOperatorReject;

        public bool CanSupervisorReject;

        public bool CanCreatorReject;

        /// <summary>
        /// Polymorphic and null by default: both readers pass MActionDecision as the expected type
        /// to ReadCompatibleObject and cast the result, and the copy constructor recreates the
        /// object with its own runtime type. Every serializer places it right after the three
        /// reject flags.
        /// </summary>
        public MActionDecision OnRejectTransferToAction;

        public bool CanOperatorTerminate;

        public bool CanSupervisorTerminate;

        public bool CanCreatorTerminate;

        /// <summary>
        /// Handled exactly like OnRejectTransferToAction, but placed after the three terminate
        /// flags in both writers.
        /// </summary>
        public MActionDecision OnFinishTransferToAction;

        public bool CanOperatorTransfer;

        public bool CanSupervisorTransfer;

        public bool CanCreatorTransfer;

        public IList<MCode> TransformTaskTypes = new List<MCode>();

        public bool CanOperatorSplit;

        public bool CanSupervisorSplit;

        public bool CanCreatorSplit;

        public IList<MCode> SplitTaskTypes = new List<MCode>();

        public bool CanOperatorDiffuse;

        public bool CanSupervisorDiffuse;

        public bool CanCreatorDiffuse;

        public IList<MCode> DiffusionTaskTypes = new List<MCode>();

        public bool CanHaveOpportunDate;

        /// <summary>
        /// DisplayFields and PopupFields hold codes, while SortFields holds MDCObjectSortOption
        /// entries, so its items are written and read with that type as the default type instead of
        /// MCode.
        /// </summary>
        public IList<MCode> DisplayFields = new List<MCode>();

        public IList<MDCObjectSortOption> SortFields = new List<MDCObjectSortOption>();

        public IList<MCode> PopupFields = new List<MCode>();

        /// <summary>
        /// The alert levels are nullable, so an unset level stays distinct from 0. They are the
        /// only values passed through the optional-int helpers on both sides, and the copy
        /// constructor carries the int? over including its null state.
        /// </summary>
        public int? AlertLevel1;

        public int? AlertLevel2;

        /// <summary>
        /// Scripting options, null by default, handled like Operator: WriteMessageInElement on
        /// output, ReadCompatibleObject with MTaskTypeScriptingOptions on input, and a new object
        /// of the same runtime type in the copy constructor.
        /// </summary>
        public MTaskTypeScriptingOptions Scripting;

        /// <summary>
        /// The cancel, archive and delete triples are written after the scripting options rather
        /// than beside the other flags; neither reader relies on that position, because both
        /// dispatch by name.
        /// </summary>
        public bool CanOperatorCancel;

        public bool CanSupervisorCancel;

        public bool CanCreatorCancel;

        public bool CanOperatorArchive;

        public bool CanSupervisorArchive;

        public bool CanCreatorArchive;

        public bool CanOperatorDelete;

        public bool CanSupervisorDelete;

        public bool CanCreatorDelete;

        /// <summary>
        /// AutoAccept and DisplayTooltip are the last two values each writer emits.
        /// </summary>
        public bool AutoAccept;

        public bool DisplayTooltip;

        /// <summary>
        /// The field initializers have already created the empty lists before this body runs.
        /// InitializeSpecificFields has an empty body, so a new instance has empty lists, null
        /// single objects, a null DistributionMode, false flags and null alert levels.
        /// </summary>
        public MTaskTypeData()
        {
            InitializeSpecificFields();
        }

        /// <summary>
        /// Builds a separate container for the same settings: each list becomes a new List filled
        /// from the source, value fields and the DistributionMode string are assigned, and the four
        /// single objects are recreated. toCopy must not be null, since its first member access
        /// would throw a NullReferenceException. Unlike the parameterless constructor, this one
        /// does not call InitializeSpecificFields.
        /// </summary>
        public MTaskTypeData(MTaskTypeData toCopy)
        {
            // The empty list from the field initializer is replaced by a new List filled from the
            // source, so later adds or removes on one instance's list do not show in the other.
            // The entries themselves are not duplicated by this constructor.
            Labels = new List<MLocalizedDescription>(toCopy.Labels);
            Descriptions = new List<MLocalizedDescription>(toCopy.Descriptions);
            // Activator.CreateInstance looks for a constructor on the runtime type that takes the
            // source object, so a subclass of MCode keeps its own type in the copy. That runtime
            // type needs such a one-argument constructor, or the call throws a
            // MissingMethodException. A null source stays null.
            Operator = toCopy.Operator != null ? (MCode) Activator.CreateInstance(toCopy.Operator.GetType(), toCopy.Operator) : null;
            Users = new List<MCode>(toCopy.Users);
            Groups = new List<MCode>(toCopy.Groups);
            Supervisors = new List<MCode>(toCopy.Supervisors);
            SupervisorGroups = new List<MCode>(toCopy.SupervisorGroups);
            Creators = new List<MCode>(toCopy.Creators);
            CreatorGroups = new List<MCode>(toCopy.CreatorGroups);
            // Strings are immutable, so sharing the same DistributionMode instance with the source
            // is enough.
            DistributionMode = toCopy.DistributionMode;
            CanOperatorReassign = toCopy.CanOperatorReassign;
            CanSupervisorReassign = toCopy.CanSupervisorReassign;
            CanCreatorReassign = toCopy.CanCreatorReassign;
            CanOperatorUnassign = toCopy.CanOperatorUnassign;
            CanSupervisorUnassign = toCopy.CanSupervisorUnassign;
            CanCreatorUnassign = toCopy.CanCreatorUnassign;
            CanOperatorReject = toCopy.CanOperatorReject;
            CanSupervisorReject = toCopy.CanSupervisorReject;
            CanCreatorReject = toCopy.CanCreatorReject;
            // The reject action decision gets the same runtime-type copy as Operator, with the
            // same one-argument constructor requirement.
            OnRejectTransferToAction = toCopy.OnRejectTransferToAction != null ? (MActionDecision) Activator.CreateInstance(toCopy.OnRejectTransferToAction.GetType(), toCopy.OnRejectTransferToAction) : null;
            CanOperatorTerminate = toCopy.CanOperatorTerminate;
            CanSupervisorTerminate = toCopy.CanSupervisorTerminate;
            CanCreatorTerminate = toCopy.CanCreatorTerminate;
            OnFinishTransferToAction = toCopy.OnFinishTransferToAction != null ? (MActionDecision) Activator.CreateInstance(toCopy.OnFinishTransferToAction.GetType(), toCopy.OnFinishTransferToAction) : null;
            CanOperatorTransfer = toCopy.CanOperatorTransfer;
            CanSupervisorTransfer = toCopy.CanSupervisorTransfer;
            CanCreatorTransfer = toCopy.CanCreatorTransfer;
            TransformTaskTypes = new List<MCode>(toCopy.TransformTaskTypes);
            CanOperatorSplit = toCopy.CanOperatorSplit;
            CanSupervisorSplit = toCopy.CanSupervisorSplit;
            CanCreatorSplit = toCopy.CanCreatorSplit;
            SplitTaskTypes = new List<MCode>(toCopy.SplitTaskTypes);
            CanOperatorDiffuse = toCopy.CanOperatorDiffuse;
            CanSupervisorDiffuse = toCopy.CanSupervisorDiffuse;
            CanCreatorDiffuse = toCopy.CanCreatorDiffuse;
            DiffusionTaskTypes = new List<MCode>(toCopy.DiffusionTaskTypes);
            CanHaveOpportunDate = toCopy.CanHaveOpportunDate;
            DisplayFields = new List<MCode>(toCopy.DisplayFields);
            SortFields = new List<MDCObjectSortOption>(toCopy.SortFields);
            PopupFields = new List<MCode>(toCopy.PopupFields);
            // int? is a value type, so this assignment copies both the number and whether it is
            // set.
            AlertLevel1 = toCopy.AlertLevel1;
            AlertLevel2 = toCopy.AlertLevel2;
            // The scripting options are also copied with their own runtime type, and that type
            // needs a constructor taking the source object.
            Scripting = toCopy.Scripting != null ? (MTaskTypeScriptingOptions) Activator.CreateInstance(toCopy.Scripting.GetType(), toCopy.Scripting) : null;
            CanOperatorCancel = toCopy.CanOperatorCancel;
            CanSupervisorCancel = toCopy.CanSupervisorCancel;
            CanCreatorCancel = toCopy.CanCreatorCancel;
            CanOperatorArchive = toCopy.CanOperatorArchive;
            CanSupervisorArchive = toCopy.CanSupervisorArchive;
            CanCreatorArchive = toCopy.CanCreatorArchive;
            CanOperatorDelete = toCopy.CanOperatorDelete;
            CanSupervisorDelete = toCopy.CanSupervisorDelete;
            CanCreatorDelete = toCopy.CanCreatorDelete;
            AutoAccept = toCopy.AutoAccept;
            DisplayTooltip = toCopy.DisplayTooltip;
        }

        #region code nouveau pour le message
        /// <summary>
        /// Initialize an object with it's default value, as defined in field initialization and not NULL value.
        /// </summary>
        public virtual void Initialize()
        {
            // Initialize is virtual, so a subclass can extend it. Here it only calls
            // InitializeSpecificFields, whose body is empty, so calling it on an existing instance
            // changes no field.
            InitializeSpecificFields();
        }
        #endregion

        #region code non généré

        /// <summary>
        /// A private hook shared by the parameterless constructor and Initialize, with an empty
        /// body. Anything placed here runs on both of those paths but not in the copy constructor.
        /// </summary>
        private void InitializeSpecificFields()
        {
        }

        #endregion


        #region XML - Partie du code généré relative à la désérialisation depuis du XML

        /// <summary>
        /// On lit les balises du XML jusqu'à la fin des données de l'objet.
        /// </summary>
        /// <param name="context">Contexte de la désérialisation</param>
        public virtual void ReadFromXML(DeserializationContext context)
        {
            // The reader must be on this object's start element. Its direct children are one level
            // deeper. For example, if the start element is at depth 2, initialDepth is 3: child
            // elements at depth 3 are dispatched, nodes at depth 4 or more are passed over by this
            // loop, and the first node back at depth 2 or less ends it.
            int initialDepth = context.XmlTextReader.Depth + 1;
            // Si l'élément courant est vide, on arrête la lecture pour éviter de descendre plus loin
            // (problème de XMLTextReader, il considère une balise vide comme un élément ouvrant)
            if (context.XmlTextReader.IsEmptyElement)
            {
                // Returning here leaves the reader on the empty element and every field unchanged.
                // Without it, the first Read in the loop would already consume the node after the
                // element, which belongs to the caller.
                return;
            }
            // A do/while is used because the reader still stands on the start element, which has
            // to be passed before any child can be seen. The EOF test stops the loop if the input
            // ends before the object closes.
            do
            {
                context.XmlTextReader.Read();
                // Only element nodes at child depth are dispatched. Text, whitespace, comments and
                // end tags at that depth fall through both branches and are read past.
                if (context.XmlTextReader.Depth == initialDepth && context.XmlTextReader.NodeType == XmlNodeType.Element)
                {
                    // The tag name is pushed as ErrorBag context before the handler call and
                    // popped after it, including for unknown tags, so pushes and pops stay paired
                    // for every dispatched element.
                    context.ErrorBag.PushContext(context.XmlTextReader.Name);
                    if (!ReadFromXMLElem(context))
                    {
                        // An unknown tag only adds a warning and reading goes on. Because this
                        // loop never dispatches deeper nodes, the unknown element's content is
                        // read past node by node until the next element at child depth.
                        context.ErrorBag.AddEntry(ErrorBag.EntryType.Warning, "Unknown tag read");
                    }
                    context.ErrorBag.PopContext();
                }
                else if (context.XmlTextReader.Depth < initialDepth)
                {
                    // A depth below initialDepth means the reader has reached this object's end
                    // tag or gone past it. Leaving here keeps the reader on that node for the
                    // caller.
                    break;
                }
            }
            while (!context.XmlTextReader.EOF);
        }

        /// <summary>
        /// Lecture d'un élément du XML.
        /// On lit uniquement les balises de premier niveau, pas les filles.
        /// </summary>
        /// <param name="context">Contexte de la désérialisation</param>
        protected virtual bool ReadFromXMLElem(DeserializationContext context)
        {
            // Matching is by exact, case-sensitive name, so distributionmode or
            // CanOperatorReassign counts as unknown. Each known case hands the reader, still on
            // the child's start tag, to a helper and returns true. A tag missing from the input
            // leaves its field untouched, and a scalar tag that appears twice ends with the later
            // value.
            switch (context.XmlTextReader.Name)
            {
                // List cases pass the existing list object, together with the expected item tag
                // and item type, so the helper works on this instance's own list rather than
                // returning a new one. Here, labels expects label children of type
                // MLocalizedDescription.
                case "labels":
                    ZalmeZa.Tools.ListTools<MLocalizedDescription>.ReadListInElement(Labels, context, "label", typeof(MLocalizedDescription));
                    return true;
                case "descriptions":
                    ZalmeZa.Tools.ListTools<MLocalizedDescription>.ReadListInElement(Descriptions, context, "description", typeof(MLocalizedDescription));
                    return true;
                case "operator":
                    // Single objects are read with their declared type as the expected type, and
                    // the result is cast back. The cast throws an InvalidCastException if the
                    // helper returns an object of an unrelated type.
                    Operator = (MCode)ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "users":
                    ZalmeZa.Tools.ListTools<MCode>.ReadListInElement(Users, context, "user", typeof(MCode));
                    return true;
                case "groups":
                    ZalmeZa.Tools.ListTools<MCode>.ReadListInElement(Groups, context, "group", typeof(MCode));
                    return true;
                case "supervisors":
                    ZalmeZa.Tools.ListTools<MCode>.ReadListInElement(Supervisors, context, "supervisor", typeof(MCode));
                    return true;
                case "supervisorGroups":
                    ZalmeZa.Tools.ListTools<MCode>.ReadListInElement(SupervisorGroups, context, "supervisorGroup", typeof(MCode));
                    return true;
                case "creators":
                    // The creators wrapper expects supervisor items, which matches the item tag
                    // WriteToXMLElem uses for Creators.
                    ZalmeZa.Tools.ListTools<MCode>.ReadListInElement(Creators, context, "supervisor", typeof(MCode));
                    return true;
                case "creatorGroups":
                    ZalmeZa.Tools.ListTools<MCode>.ReadListInElement(CreatorGroups, context, "creatorGroup", typeof(MCode));
                    return true;
                case "distributionMode":
                    DistributionMode = ZalmeZa.Tools.XMLTools.ReadMandatoryStringInElement(context);
                    return true;
                case "canOperatorReassign":
                    // Every flag case follows this pattern: the bool returned by the helper
                    // overwrites the field.
                    CanOperatorReassign = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "canSupervisorReassign":
                    CanSupervisorReassign = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "canCreatorReassign":
                    CanCreatorReassign = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "canOperatorUnassign":
                    CanOperatorUnassign = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "canSupervisorUnassign":
                    CanSupervisorUnassign = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "canCreatorUnassign":
                    CanCreatorUnassign = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "canOperatorReject":
                    CanOperatorReject = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "canSupervisorReject":
                    CanSupervisorReject = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "canCreatorReject":
                    CanCreatorReject = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "onRejectTransferToAction":
                    OnRejectTransferToAction = (MActionDecision)ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MActionDecision));
                    return true;
                case "canOperatorTerminate":
                    CanOperatorTerminate = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "canSupervisorTerminate":
                    CanSupervisorTerminate = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "canCreatorTerminate":
                    CanCreatorTerminate = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "onFinishTransferToAction":
                    OnFinishTransferToAction = (MActionDecision)ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MActionDecision));
                    return true;
                case "canOperatorTransfer":
                    CanOperatorTransfer = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "canSupervisorTransfer":
                    CanSupervisorTransfer = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "canCreatorTransfer":
                    CanCreatorTransfer = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "transformTaskTypes":
                    ZalmeZa.Tools.ListTools<MCode>.ReadListInElement(TransformTaskTypes, context, "transformTaskType", typeof(MCode));
                    return true;
                case "canOperatorSplit":
                    CanOperatorSplit = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "canSupervisorSplit":
                    CanSupervisorSplit = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "canCreatorSplit":
                    CanCreatorSplit = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "splitTaskTypes":
                    ZalmeZa.Tools.ListTools<MCode>.ReadListInElement(SplitTaskTypes, context, "splitTaskType", typeof(MCode));
                    return true;
                case "canOperatorDiffuse":
                    CanOperatorDiffuse = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "canSupervisorDiffuse":
                    CanSupervisorDiffuse = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "canCreatorDiffuse":
                    CanCreatorDiffuse = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "diffusionTaskTypes":
                    ZalmeZa.Tools.ListTools<MCode>.ReadListInElement(DiffusionTaskTypes, context, "diffusionTaskType", typeof(MCode));
                    return true;
                case "canHaveOpportunDate":
                    CanHaveOpportunDate = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "displayFields":
                    ZalmeZa.Tools.ListTools<MCode>.ReadListInElement(DisplayFields, context, "displayField", typeof(MCode));
                    return true;
                case "sortFields":
                    ZalmeZa.Tools.ListTools<MDCObjectSortOption>.ReadListInElement(SortFields, context, "sortField", typeof(MDCObjectSortOption));
                    return true;
                case "popupFields":
                    ZalmeZa.Tools.ListTools<MCode>.ReadListInElement(PopupFields, context, "popupField", typeof(MCode));
                    return true;
                case "alertLevel1":
                    // The alert levels use the optional-int reader, the counterpart of
                    // WriteOptionalIntInElement, which WriteToXMLElem uses for them.
                    AlertLevel1 = ZalmeZa.Tools.XMLTools.ReadOptionalIntInElement(context);
                    return true;
                case "alertLevel2":
                    AlertLevel2 = ZalmeZa.Tools.XMLTools.ReadOptionalIntInElement(context);
                    return true;
                case "scripting":
                    // Scripting is read with MTaskTypeScriptingOptions as the expected type, the
                    // same type WriteToXMLElem passes to WriteMessageInElement.
                    Scripting = (MTaskTypeScriptingOptions)ZalmeZa.Tools.XMLTools.ReadCompatibleObject(context, typeof(MTaskTypeScriptingOptions));
                    return true;
                case "canOperatorCancel":
                    CanOperatorCancel = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "canSupervisorCancel":
                    CanSupervisorCancel = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "canCreatorCancel":
                    CanCreatorCancel = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "canOperatorArchive":
                    CanOperatorArchive = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "canSupervisorArchive":
                    CanSupervisorArchive = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "canCreatorArchive":
                    CanCreatorArchive = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "canOperatorDelete":
                    CanOperatorDelete = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "canSupervisorDelete":
                    CanSupervisorDelete = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "canCreatorDelete":
                    CanCreatorDelete = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "autoAccept":
                    AutoAccept = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "displayTooltip":
                    DisplayTooltip = ZalmeZa.Tools.XMLTools.ReadMandatoryBoolInElement(context);
                    return true;

                // Returning false makes ReadFromXML log the Unknown tag read warning. Because this
                // method is protected virtual, a subclass can handle its own tags and fall back to
                // this one for the rest.
                default:
                    // format non reconnu
                    return false;
            }
        }

        #endregion

        #region XML - Partie du code généré relative à la sérialisation vers du XML

        /// <summary>
        /// Sérialisation d'un message vers un flux en XML
        /// </summary>
        /// <param name="context">Contexte de sérialisation</param>
        /// <param name="rootTagOverride">
        /// Nom de la balise à utiliser à la place de la balise racine calculée
        /// à partir du nom de type.
        /// null : pas d'override, -&gt; nom du type en balise racine
        /// string : override avec ce nom -&gt; celui ci en balise racine
        /// </param>
        /// <param name="defaultType">
        /// Type "défaut" pour la sérialisation polymorphique.
        /// Si il est égal au type de l'objet, on n'émet pas l'attribut sdstype,
        /// sinon on le sort.
        /// </param>
        public virtual void WriteToXML(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            // Callers that embed the object under a field name pass that name here, just as
            // WriteToXMLElem passes label or user to its entries.
            if (rootTagOverride != null)
            {
                context.XmlTextWriter.WriteStartElement(rootTagOverride);
            }
            else
            {
                // The default root name is the literal MTaskTypeData, not GetType().Name. A
                // subclass written without an override therefore gets the same root tag and is
                // told apart only by the sdstype attribute.
                context.XmlTextWriter.WriteStartElement("MTaskTypeData");
            }

            // sdstype carries the runtime type's short name when it differs from the type the
            // caller expects. For example, writing an instance of a subclass SubType with
            // defaultType typeof(MTaskTypeData) adds sdstype="SubType". If defaultType is null or
            // equals the runtime type, no attribute is written.
            if (defaultType != null && !defaultType.Equals(GetType()))
            {
                context.XmlTextWriter.WriteAttributeString("sdstype", GetType().Name);
            }

            // The attribute has to be written before this call, because an XmlWriter accepts
            // attributes only while the start tag is still open, and writing the first child
            // element closes it.
            WriteToXMLElem(context);

            // Closes the root element opened above, so each start call has its matching end call.
            context.XmlTextWriter.WriteEndElement();
        }

        /// <summary>
        /// Ecriture dans le flux du XML de cet objet
        /// </summary>
        /// <param name="context">Contexte de sérialisation</param>
        protected virtual void WriteToXMLElem(SerializationContext context)
        {
            // Each list is written as a wrapper element with one item element per entry, so an
            // empty list still produces an empty wrapper such as <labels />. Entries must not be
            // null, because WriteToXML is called on each one.
            context.XmlTextWriter.WriteStartElement("labels");
            foreach (var curLabels in Labels)
            {
                curLabels.WriteToXML(context, "label", typeof(MLocalizedDescription));
            }
            context.XmlTextWriter.WriteEndElement();
            context.XmlTextWriter.WriteStartElement("descriptions");
            foreach (var curDescriptions in Descriptions)
            {
                curDescriptions.WriteToXML(context, "description", typeof(MLocalizedDescription));
            }
            context.XmlTextWriter.WriteEndElement();
            // Single objects go through WriteMessageInElement with a tag name and expected type,
            // the same pair ReadFromXMLElem uses to read them back.
            ZalmeZa.Tools.XMLTools.WriteMessageInElement(Operator, context, "operator", typeof(MCode));
            context.XmlTextWriter.WriteStartElement("users");
            foreach (var curUsers in Users)
            {
                curUsers.WriteToXML(context, "user", typeof(MCode));
            }
            context.XmlTextWriter.WriteEndElement();
            context.XmlTextWriter.WriteStartElement("groups");
            foreach (var curGroups in Groups)
            {
                curGroups.WriteToXML(context, "group", typeof(MCode));
            }
            context.XmlTextWriter.WriteEndElement();
            context.XmlTextWriter.WriteStartElement("supervisors");
            foreach (var curSupervisors in Supervisors)
            {
                curSupervisors.WriteToXML(context, "supervisor", typeof(MCode));
            }
            context.XmlTextWriter.WriteEndElement();
            context.XmlTextWriter.WriteStartElement("supervisorGroups");
            foreach (var curSupervisorGroups in SupervisorGroups)
            {
                curSupervisorGroups.WriteToXML(context, "supervisorGroup", typeof(MCode));
            }
            context.XmlTextWriter.WriteEndElement();
            context.XmlTextWriter.WriteStartElement("creators");
            // Creator entries are written with the supervisor item tag, which ReadFromXMLElem
            // expects under creators, so the two must be changed together.
            foreach (var curSupervisors in Creators)
            {
                curSupervisors.WriteToXML(context, "supervisor", typeof(MCode));
            }
            context.XmlTextWriter.WriteEndElement();
            context.XmlTextWriter.WriteStartElement("creatorGroups");
            foreach (var curCreatorGroups in CreatorGroups)
            {
                curCreatorGroups.WriteToXML(context, "creatorGroup", typeof(MCode));
            }
            context.XmlTextWriter.WriteEndElement();
            // The element order here sets only the output order. ReadFromXMLElem matches by name,
            // so reordering these calls does not break reading.
            ZalmeZa.Tools.XMLTools.WriteMandatoryStringInElement(DistributionMode, context, "distributionMode");
            ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(CanOperatorReassign, context, "canOperatorReassign");
            ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(CanSupervisorReassign, context, "canSupervisorReassign");
            ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(CanCreatorReassign, context, "canCreatorReassign");
            ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(CanOperatorUnassign, context, "canOperatorUnassign");
            ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(CanSupervisorUnassign, context, "canSupervisorUnassign");
            ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(CanCreatorUnassign, context, "canCreatorUnassign");
            ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(CanOperatorReject, context, "canOperatorReject");
            ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(CanSupervisorReject, context, "canSupervisorReject");
            ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(CanCreatorReject, context, "canCreatorReject");
            ZalmeZa.Tools.XMLTools.WriteMessageInElement(OnRejectTransferToAction, context, "onRejectTransferToAction", typeof(MActionDecision));
            ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(CanOperatorTerminate, context, "canOperatorTerminate");
            ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(CanSupervisorTerminate, context, "canSupervisorTerminate");
            ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(CanCreatorTerminate, context, "canCreatorTerminate");
            ZalmeZa.Tools.XMLTools.WriteMessageInElement(OnFinishTransferToAction, context, "onFinishTransferToAction", typeof(MActionDecision));
            ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(CanOperatorTransfer, context, "canOperatorTransfer");
            ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(CanSupervisorTransfer, context, "canSupervisorTransfer");
            ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(CanCreatorTransfer, context, "canCreatorTransfer");
            // Each task type list is written right after its own flag triple, using the item tags
            // transformTaskType, splitTaskType and diffusionTaskType that ReadFromXMLElem expects.
            context.XmlTextWriter.WriteStartElement("transformTaskTypes");
            foreach (var curTransformTaskTypes in TransformTaskTypes)
            {
                curTransformTaskTypes.WriteToXML(context, "transformTaskType", typeof(MCode));
            }
            context.XmlTextWriter.WriteEndElement();
            ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(CanOperatorSplit, context, "canOperatorSplit");
            ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(CanSupervisorSplit, context, "canSupervisorSplit");
            ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(CanCreatorSplit, context, "canCreatorSplit");
            context.XmlTextWriter.WriteStartElement("splitTaskTypes");
            foreach (var curSplitTaskTypes in SplitTaskTypes)
            {
                curSplitTaskTypes.WriteToXML(context, "splitTaskType", typeof(MCode));
            }
            context.XmlTextWriter.WriteEndElement();
            ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(CanOperatorDiffuse, context, "canOperatorDiffuse");
            ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(CanSupervisorDiffuse, context, "canSupervisorDiffuse");
            ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(CanCreatorDiffuse, context, "canCreatorDiffuse");
            context.XmlTextWriter.WriteStartElement("diffusionTaskTypes");
            foreach (var curDiffusionTaskTypes in DiffusionTaskTypes)
            {
                curDiffusionTaskTypes.WriteToXML(context, "diffusionTaskType", typeof(MCode));
            }
            context.XmlTextWriter.WriteEndElement();
            ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(CanHaveOpportunDate, context, "canHaveOpportunDate");
            context.XmlTextWriter.WriteStartElement("displayFields");
            foreach (var curDisplayFields in DisplayFields)
            {
                curDisplayFields.WriteToXML(context, "displayField", typeof(MCode));
            }
            context.XmlTextWriter.WriteEndElement();
            context.XmlTextWriter.WriteStartElement("sortFields");
            foreach (var curSortFields in SortFields)
            {
                curSortFields.WriteToXML(context, "sortField", typeof(MDCObjectSortOption));
            }
            context.XmlTextWriter.WriteEndElement();
            context.XmlTextWriter.WriteStartElement("popupFields");
            foreach (var curPopupFields in PopupFields)
            {
                curPopupFields.WriteToXML(context, "popupField", typeof(MCode));
            }
            context.XmlTextWriter.WriteEndElement();
            // The alert levels are the only values passed to the optional-int helper, so their
            // int? state reaches it unchanged.
            ZalmeZa.Tools.XMLTools.WriteOptionalIntInElement(AlertLevel1, context, "alertLevel1");
            ZalmeZa.Tools.XMLTools.WriteOptionalIntInElement(AlertLevel2, context, "alertLevel2");
            ZalmeZa.Tools.XMLTools.WriteMessageInElement(Scripting, context, "scripting", typeof(MTaskTypeScriptingOptions));
            ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(CanOperatorCancel, context, "canOperatorCancel");
            ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(CanSupervisorCancel, context, "canSupervisorCancel");
            ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(CanCreatorCancel, context, "canCreatorCancel");
            ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(CanOperatorArchive, context, "canOperatorArchive");
            ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(CanSupervisorArchive, context, "canSupervisorArchive");
            ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(CanCreatorArchive, context, "canCreatorArchive");
            ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(CanOperatorDelete, context, "canOperatorDelete");
            ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(CanSupervisorDelete, context, "canSupervisorDelete");
            ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(CanCreatorDelete, context, "canCreatorDelete");
            ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(AutoAccept, context, "autoAccept");
            // DisplayTooltip is the last child element; after it, WriteToXML closes the root
            // element.
            ZalmeZa.Tools.XMLTools.WriteMandatoryBoolInElement(DisplayTooltip, context, "displayTooltip");
        }

        #endregion

        #region JSON - Partie du code généré relative à la sérialisation vers du JSON

        /// <summary>
        /// Sérialisation d'un message vers un flux en JSON
        /// </summary>
        /// <param name="context">Contexte de sérialisation</param>
        /// <param name="defaultType">
        /// Type "défaut" pour la sérialisation polymorphique.
        /// Si il est égal au type de l'objet, on n'émet pas l'attribut sdstype,
        /// sinon on le sort.
        /// </param>
        public virtual void WriteToJSON(SerializationContext context, Type defaultType)
        {
            // This overload writes a bare object with no property name, which fits a position that
            // expects a value, such as an array item. The list loops in WriteToJSONElem call the
            // same two-argument form on their entries.
            context.JsonTextWriter.WriteStartObject();

            // sdstype follows the same rule as in WriteToXML and is written as the first property,
            // ahead of every field.
            if (defaultType != null && !defaultType.Equals(GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }

            WriteToJSONElem(context);

            context.JsonTextWriter.WriteEndObject();
        }

        /// <summary>
        /// This overload writes the object as the value of a named property, so the writer must be
        /// inside an enclosing object. At the top level or inside an array, writing a property name
        /// is invalid, and the writer throws a JsonWriterException.
        /// </summary>
        public virtual void WriteToJSON(SerializationContext context, string rootTagOverride, Type defaultType)
        {
            if (rootTagOverride != null)
            {
                context.JsonTextWriter.WritePropertyName(rootTagOverride);
            }
            else
            {
                // Without an override the property is named MTaskTypeData, whatever the runtime
                // type is.
                context.JsonTextWriter.WritePropertyName("MTaskTypeData");
            }
            
            context.JsonTextWriter.WriteStartObject();

            if (defaultType != null && !defaultType.Equals(GetType()))
            {
                context.JsonTextWriter.WritePropertyName("sdstype");
                context.JsonTextWriter.WriteValue(GetType().Name);
            }

            WriteToJSONElem(context);

            context.JsonTextWriter.WriteEndObject();
        }

        /// <summary>
        /// Ecriture dans le flux du JSON de cet objet
        /// </summary>
        /// <param name="context">Contexte de sérialisation</param>
        protected virtual void WriteToJSONElem(SerializationContext context)
        {
            // Lists become named arrays of bare objects. Unlike XML, no item name such as label
            // appears in the output, although ReadFromJSONElem still passes those names to its
            // list helper.
            context.JsonTextWriter.WritePropertyName("labels");
            context.JsonTextWriter.WriteStartArray();
            foreach (var curLabels in Labels)
            {
                curLabels.WriteToJSON(context, typeof(MLocalizedDescription));
            }
            context.JsonTextWriter.WriteEndArray();
            context.JsonTextWriter.WritePropertyName("descriptions");
            context.JsonTextWriter.WriteStartArray();
            foreach (var curDescriptions in Descriptions)
            {
                curDescriptions.WriteToJSON(context, typeof(MLocalizedDescription));
            }
            context.JsonTextWriter.WriteEndArray();
            // JSONTools.WriteMessageInElement takes the property name itself, whereas the list
            // blocks above write their property name here before opening the array.
            ZalmeZa.Tools.JSONTools.WriteMessageInElement(Operator, context, "operator", typeof(MCode));
            context.JsonTextWriter.WritePropertyName("users");
            context.JsonTextWriter.WriteStartArray();
            foreach (var curUsers in Users)
            {
                curUsers.WriteToJSON(context, typeof(MCode));
            }
            context.JsonTextWriter.WriteEndArray();
            context.JsonTextWriter.WritePropertyName("groups");
            context.JsonTextWriter.WriteStartArray();
            foreach (var curGroups in Groups)
            {
                curGroups.WriteToJSON(context, typeof(MCode));
            }
            context.JsonTextWriter.WriteEndArray();
            context.JsonTextWriter.WritePropertyName("supervisors");
            context.JsonTextWriter.WriteStartArray();
            foreach (var curSupervisors in Supervisors)
            {
                curSupervisors.WriteToJSON(context, typeof(MCode));
            }
            context.JsonTextWriter.WriteEndArray();
            context.JsonTextWriter.WritePropertyName("supervisorGroups");
            context.JsonTextWriter.WriteStartArray();
            foreach (var curSupervisorGroups in SupervisorGroups)
            {
                curSupervisorGroups.WriteToJSON(context, typeof(MCode));
            }
            context.JsonTextWriter.WriteEndArray();
            context.JsonTextWriter.WritePropertyName("creators");
            context.JsonTextWriter.WriteStartArray();
            // Creators is written as an array under creators. Item names do not appear in JSON, so
            // the supervisor item name used when reading it back leaves no trace in the output.
            foreach (var curSupervisors in Creators)
            {
                curSupervisors.WriteToJSON(context, typeof(MCode));
            }
            context.JsonTextWriter.WriteEndArray();
            context.JsonTextWriter.WritePropertyName("creatorGroups");
            context.JsonTextWriter.WriteStartArray();
            foreach (var curCreatorGroups in CreatorGroups)
            {
                curCreatorGroups.WriteToJSON(context, typeof(MCode));
            }
            context.JsonTextWriter.WriteEndArray();
            // The property order here matches WriteToXMLElem element for element, but
            // ReadFromJSONElem dispatches by name, so reading does not depend on it.
            ZalmeZa.Tools.JSONTools.WriteMandatoryStringInElement(DistributionMode, context, "distributionMode");
            ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(CanOperatorReassign, context, "canOperatorReassign");
            ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(CanSupervisorReassign, context, "canSupervisorReassign");
            ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(CanCreatorReassign, context, "canCreatorReassign");
            ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(CanOperatorUnassign, context, "canOperatorUnassign");
            ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(CanSupervisorUnassign, context, "canSupervisorUnassign");
            ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(CanCreatorUnassign, context, "canCreatorUnassign");
            ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(CanOperatorReject, context, "canOperatorReject");
            ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(CanSupervisorReject, context, "canSupervisorReject");
            ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(CanCreatorReject, context, "canCreatorReject");
            ZalmeZa.Tools.JSONTools.WriteMessageInElement(OnRejectTransferToAction, context, "onRejectTransferToAction", typeof(MActionDecision));
            ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(CanOperatorTerminate, context, "canOperatorTerminate");
            ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(CanSupervisorTerminate, context, "canSupervisorTerminate");
            ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(CanCreatorTerminate, context, "canCreatorTerminate");
            ZalmeZa.Tools.JSONTools.WriteMessageInElement(OnFinishTransferToAction, context, "onFinishTransferToAction", typeof(MActionDecision));
            ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(CanOperatorTransfer, context, "canOperatorTransfer");
            ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(CanSupervisorTransfer, context, "canSupervisorTransfer");
            ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(CanCreatorTransfer, context, "canCreatorTransfer");
            context.JsonTextWriter.WritePropertyName("transformTaskTypes");
            context.JsonTextWriter.WriteStartArray();
            foreach (var curTransformTaskTypes in TransformTaskTypes)
            {
                curTransformTaskTypes.WriteToJSON(context, typeof(MCode));
            }
            context.JsonTextWriter.WriteEndArray();
            ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(CanOperatorSplit, context, "canOperatorSplit");
            ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(CanSupervisorSplit, context, "canSupervisorSplit");
            ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(CanCreatorSplit, context, "canCreatorSplit");
            context.JsonTextWriter.WritePropertyName("splitTaskTypes");
            context.JsonTextWriter.WriteStartArray();
            foreach (var curSplitTaskTypes in SplitTaskTypes)
            {
                curSplitTaskTypes.WriteToJSON(context, typeof(MCode));
            }
            context.JsonTextWriter.WriteEndArray();
            ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(CanOperatorDiffuse, context, "canOperatorDiffuse");
            ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(CanSupervisorDiffuse, context, "canSupervisorDiffuse");
            ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(CanCreatorDiffuse, context, "canCreatorDiffuse");
            context.JsonTextWriter.WritePropertyName("diffusionTaskTypes");
            context.JsonTextWriter.WriteStartArray();
            foreach (var curDiffusionTaskTypes in DiffusionTaskTypes)
            {
                curDiffusionTaskTypes.WriteToJSON(context, typeof(MCode));
            }
            context.JsonTextWriter.WriteEndArray();
            ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(CanHaveOpportunDate, context, "canHaveOpportunDate");
            context.JsonTextWriter.WritePropertyName("displayFields");
            context.JsonTextWriter.WriteStartArray();
            foreach (var curDisplayFields in DisplayFields)
            {
                curDisplayFields.WriteToJSON(context, typeof(MCode));
            }
            context.JsonTextWriter.WriteEndArray();
            context.JsonTextWriter.WritePropertyName("sortFields");
            context.JsonTextWriter.WriteStartArray();
            foreach (var curSortFields in SortFields)
            {
                curSortFields.WriteToJSON(context, typeof(MDCObjectSortOption));
            }
            context.JsonTextWriter.WriteEndArray();
            context.JsonTextWriter.WritePropertyName("popupFields");
            context.JsonTextWriter.WriteStartArray();
            foreach (var curPopupFields in PopupFields)
            {
                curPopupFields.WriteToJSON(context, typeof(MCode));
            }
            context.JsonTextWriter.WriteEndArray();
            // The optional-int helpers write the alert levels and are paired with
            // ReadOptionalIntInElement in ReadFromJSONElem.
            ZalmeZa.Tools.JSONTools.WriteOptionalIntInElement(AlertLevel1, context, "alertLevel1");
            ZalmeZa.Tools.JSONTools.WriteOptionalIntInElement(AlertLevel2, context, "alertLevel2");
            ZalmeZa.Tools.JSONTools.WriteMessageInElement(Scripting, context, "scripting", typeof(MTaskTypeScriptingOptions));
            ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(CanOperatorCancel, context, "canOperatorCancel");
            ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(CanSupervisorCancel, context, "canSupervisorCancel");
            ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(CanCreatorCancel, context, "canCreatorCancel");
            ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(CanOperatorArchive, context, "canOperatorArchive");
            ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(CanSupervisorArchive, context, "canSupervisorArchive");
            ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(CanCreatorArchive, context, "canCreatorArchive");
            ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(CanOperatorDelete, context, "canOperatorDelete");
            ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(CanSupervisorDelete, context, "canSupervisorDelete");
            ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(CanCreatorDelete, context, "canCreatorDelete");
            ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(AutoAccept, context, "autoAccept");
            ZalmeZa.Tools.JSONTools.WriteMandatoryBoolInElement(DisplayTooltip, context, "displayTooltip");
        }

        #endregion

        #region JSON - Partie du code généré relative à la désérialisation depuis du JSON

        /// <summary>
        /// On lit les tokens du JSON jusqu'à la fin des données de l'objet.
        /// </summary>
        /// <param name="context">Contexte de la désérialisation</param>
        public virtual void ReadFromJSON(DeserializationContext context)
        {
            // The loop expects the reader on this object's StartObject or on its first property.
            // It ends with the reader on the object's EndObject, which the caller has to step
            // past. For {"autoAccept":true}, StartObject is stepped over, the autoAccept name is
            // dispatched, and once the handler has consumed true, the next Read lands on EndObject
            // and the loop stops.
            while (context.JsonTextReader.TokenType != Newtonsoft.Json.JsonToken.EndObject)
            {
                // Only property names are acted on. Any other token at this level, such as the
                // opening StartObject, is stepped over by the Read below.
                if (context.JsonTextReader.TokenType == Newtonsoft.Json.JsonToken.PropertyName)
                {
                    // After a handler returns, the Read below moves one token on before EndObject
                    // is tested again. Each handler therefore has to stop on the last token of its
                    // value: if it stopped one token early inside a nested object, that nested
                    // EndObject would end this loop too soon.
                    if (!ReadFromJSONElem(context))
                    {
                        // An unknown property gets no warning, unlike in the XML reader. Skip on a
                        // PropertyName token moves over the property's whole value, nested objects
                        // and arrays included, so its contents are not taken for this object's own
                        // properties.
                        context.JsonTextReader.Skip();
                    }
                }
                context.JsonTextReader.Read();
            }
        }

        /// <summary>
        /// Lecture d'un élément du JSON.
        /// </summary>
        /// <param name="context">Contexte de la désérialisation</param>
        protected virtual bool ReadFromJSONElem(DeserializationContext context)
        {
            // ReadFromJSON calls this only when the current token is a PropertyName, whose Value
            // is the name as a string. The cases mirror ReadFromXMLElem, with the JSON helpers in
            // place of the XML ones, and names must match exactly, case included.
            switch (context.JsonTextReader.Value.ToString())
            {
                case "labels":
                    // The list helper is called while the reader is still on the property name. As
                    // in the XML reader, it is given the existing list plus an item name and item
                    // type.
                    ZalmeZa.Tools.ListTools<MLocalizedDescription>.ReadListInJsonElement(Labels, context, "label", typeof(MLocalizedDescription));
                    return true;
                case "descriptions":
                    ZalmeZa.Tools.ListTools<MLocalizedDescription>.ReadListInJsonElement(Descriptions, context, "description", typeof(MLocalizedDescription));
                    return true;
                case "operator":
                    // Single-object properties differ from the rest: the reader first moves from
                    // the property name onto the value's first token, and only then is
                    // ReadCompatibleObject called. The list and scalar helpers are called while
                    // still on the name. The same extra Read appears for onRejectTransferToAction,
                    // onFinishTransferToAction and scripting.
                    context.JsonTextReader.Read();
                    Operator = (MCode)ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MCode));
                    return true;
                case "users":
                    ZalmeZa.Tools.ListTools<MCode>.ReadListInJsonElement(Users, context, "user", typeof(MCode));
                    return true;
                case "groups":
                    ZalmeZa.Tools.ListTools<MCode>.ReadListInJsonElement(Groups, context, "group", typeof(MCode));
                    return true;
                case "supervisors":
                    ZalmeZa.Tools.ListTools<MCode>.ReadListInJsonElement(Supervisors, context, "supervisor", typeof(MCode));
                    return true;
                case "supervisorGroups":
                    ZalmeZa.Tools.ListTools<MCode>.ReadListInJsonElement(SupervisorGroups, context, "supervisorGroup", typeof(MCode));
                    return true;
                case "creators":
                    // Creators is read with the supervisor item name, the same as on the XML side.
                    ZalmeZa.Tools.ListTools<MCode>.ReadListInJsonElement(Creators, context, "supervisor", typeof(MCode));
                    return true;
                case "creatorGroups":
                    ZalmeZa.Tools.ListTools<MCode>.ReadListInJsonElement(CreatorGroups, context, "creatorGroup", typeof(MCode));
                    return true;
                case "distributionMode":
                    // Scalar helpers start on the property name, and the value they return
                    // overwrites the field, so a property that appears twice in the input keeps
                    // the last value read.
                    DistributionMode = ZalmeZa.Tools.JSONTools.ReadMandatoryStringInElement(context);
                    return true;
                case "canOperatorReassign":
                    CanOperatorReassign = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "canSupervisorReassign":
                    CanSupervisorReassign = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "canCreatorReassign":
                    CanCreatorReassign = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "canOperatorUnassign":
                    CanOperatorUnassign = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "canSupervisorUnassign":
                    CanSupervisorUnassign = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "canCreatorUnassign":
                    CanCreatorUnassign = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "canOperatorReject":
                    CanOperatorReject = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "canSupervisorReject":
                    CanSupervisorReject = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "canCreatorReject":
                    CanCreatorReject = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "onRejectTransferToAction":
                    context.JsonTextReader.Read();
                    OnRejectTransferToAction = (MActionDecision)ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MActionDecision));
                    return true;
                case "canOperatorTerminate":
                    CanOperatorTerminate = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "canSupervisorTerminate":
                    CanSupervisorTerminate = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "canCreatorTerminate":
                    CanCreatorTerminate = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "onFinishTransferToAction":
                    context.JsonTextReader.Read();
                    OnFinishTransferToAction = (MActionDecision)ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MActionDecision));
                    return true;
                case "canOperatorTransfer":
                    CanOperatorTransfer = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "canSupervisorTransfer":
                    CanSupervisorTransfer = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "canCreatorTransfer":
                    CanCreatorTransfer = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "transformTaskTypes":
                    ZalmeZa.Tools.ListTools<MCode>.ReadListInJsonElement(TransformTaskTypes, context, "transformTaskType", typeof(MCode));
                    return true;
                case "canOperatorSplit":
                    CanOperatorSplit = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "canSupervisorSplit":
                    CanSupervisorSplit = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "canCreatorSplit":
                    CanCreatorSplit = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "splitTaskTypes":
                    ZalmeZa.Tools.ListTools<MCode>.ReadListInJsonElement(SplitTaskTypes, context, "splitTaskType", typeof(MCode));
                    return true;
                case "canOperatorDiffuse":
                    CanOperatorDiffuse = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "canSupervisorDiffuse":
                    CanSupervisorDiffuse = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "canCreatorDiffuse":
                    CanCreatorDiffuse = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "diffusionTaskTypes":
                    ZalmeZa.Tools.ListTools<MCode>.ReadListInJsonElement(DiffusionTaskTypes, context, "diffusionTaskType", typeof(MCode));
                    return true;
                case "canHaveOpportunDate":
                    CanHaveOpportunDate = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "displayFields":
                    ZalmeZa.Tools.ListTools<MCode>.ReadListInJsonElement(DisplayFields, context, "displayField", typeof(MCode));
                    return true;
                case "sortFields":
                    ZalmeZa.Tools.ListTools<MDCObjectSortOption>.ReadListInJsonElement(SortFields, context, "sortField", typeof(MDCObjectSortOption));
                    return true;
                case "popupFields":
                    ZalmeZa.Tools.ListTools<MCode>.ReadListInJsonElement(PopupFields, context, "popupField", typeof(MCode));
                    return true;
                case "alertLevel1":
                    // The alert levels use the optional-int reader, whose result is stored in the
                    // int? field.
                    AlertLevel1 = ZalmeZa.Tools.JSONTools.ReadOptionalIntInElement(context);
                    return true;
                case "alertLevel2":
                    AlertLevel2 = ZalmeZa.Tools.JSONTools.ReadOptionalIntInElement(context);
                    return true;
                case "scripting":
                    context.JsonTextReader.Read();
                    Scripting = (MTaskTypeScriptingOptions)ZalmeZa.Tools.JSONTools.ReadCompatibleObject(context, typeof(MTaskTypeScriptingOptions));
                    return true;
                case "canOperatorCancel":
                    CanOperatorCancel = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "canSupervisorCancel":
                    CanSupervisorCancel = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "canCreatorCancel":
                    CanCreatorCancel = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "canOperatorArchive":
                    CanOperatorArchive = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "canSupervisorArchive":
                    CanSupervisorArchive = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "canCreatorArchive":
                    CanCreatorArchive = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "canOperatorDelete":
                    CanOperatorDelete = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "canSupervisorDelete":
                    CanSupervisorDelete = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "canCreatorDelete":
                    CanCreatorDelete = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "autoAccept":
                    AutoAccept = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
                    return true;
                case "displayTooltip":
                    DisplayTooltip = ZalmeZa.Tools.JSONTools.ReadMandatoryBoolInElement(context);
                    return true;

                // Returning false makes ReadFromJSON Skip the property's value without logging
                // anything.
                default:
                    // format non reconnu
                    return false;
            }
        }
        #endregion
    }
}
