// The service contract and data types of the CMIS 1.1 RepositoryService (OASIS CMIS 1.1 Web Services binding)
// that RepositoryServicePortClient calls: only the type operations and the members they carry.
namespace DrareNo.CMIS.CMISWebServices {
    using System.ServiceModel;
    using System.Xml.Serialization;

    /// <summary>
    /// The three namespaces the messages use. The request and response wrappers, their body members
    /// and the list, container and extension types belong to Messaging. Repository and type
    /// definitions belong to Core, and the port contract belongs to Ws. A wrong URI here makes the
    /// serializer write, or expect, elements under a name the service does not match.
    /// </summary>
    internal static class CmisNs {
        public const string Messaging = "http://docs.oasis-open.org/ns/cmis/messaging/200908/";
        public const string Core = "http://docs.oasis-open.org/ns/cmis/core/200908/";
        public const string Ws = "http://docs.oasis-open.org/ns/cmis/ws/200908/";
    }

    /// <summary>
    /// Namespace and Name give the contract its qualified name on the wire. ConfigurationName is
    /// the name an endpoint's contract attribute in configuration must carry for the client to find
    /// this contract. XmlSerializerFormat makes WCF serialize the message contracts below with
    /// XmlSerializer, so the Xml attributes on them decide the element layout.
    /// </summary>
    [ServiceContract(Namespace = CmisNs.Ws, Name = "RepositoryServicePort", ConfigurationName = "CMISWebServices.RepositoryServicePort")]
    [XmlSerializerFormat]
    public interface RepositoryServicePort {
        /// <summary>
        /// Each operation takes and returns a single message contract, so the request and response
        /// classes, not parameter lists, fix the body of each SOAP message.
        /// </summary>
        [OperationContract] getRepositoriesResponse getRepositories(getRepositoriesRequest request);
        [OperationContract] getRepositoryInfoResponse getRepositoryInfo(getRepositoryInfoRequest request);
        [OperationContract] getTypeChildrenResponse getTypeChildren(getTypeChildrenRequest request);
        [OperationContract] getTypeDescendantsResponse getTypeDescendants(getTypeDescendantsRequest request);
        [OperationContract] getTypeDefinitionResponse getTypeDefinition(getTypeDefinitionRequest request);
        [OperationContract] createTypeResponse createType(createTypeRequest request);
        [OperationContract] updateTypeResponse updateType(updateTypeRequest request);
        [OperationContract] deleteTypeResponse deleteType(deleteTypeRequest request);
    }

    [XmlType(Namespace = CmisNs.Messaging)]
    public class cmisExtensionType {
        /// <summary>
        /// XmlAnyElement collects whatever child elements the extension carries, in any namespace,
        /// as raw XmlElement values, so extensions pass through without a type of their own.
        /// </summary>
        [XmlAnyElement] public System.Xml.XmlElement[] Any;
    }

    [XmlType(Namespace = CmisNs.Core)]
    public class cmisRepositoryEntryType {
        /// <summary>
        /// A repository as getRepositories lists it: only its id and name. getRepositoryInfo, given
        /// such an id, returns the fuller cmisRepositoryInfoType.
        /// </summary>
        public string repositoryId;
        public string repositoryName;
    }

    [XmlType(Namespace = CmisNs.Core)]
    public class cmisRepositoryInfoType {
        public string repositoryId;
        public string repositoryName;
        public string repositoryDescription;
        public string rootFolderId;
        public string cmisVersionSupported;
    }

    [XmlType(Namespace = CmisNs.Core)]
    public class cmisTypeDefinitionType {
        /// <summary>
        /// Only these six members of a type definition are mapped. XmlSerializer skips any other
        /// element of a definition the service sends, and createType and updateType can send only
        /// these.
        /// </summary>
        public string id;
        public string localName;
        public string displayName;
        public string description;
        public string baseId;
        public string parentId;
    }

    [XmlType(Namespace = CmisNs.Messaging)]
    public class cmisTypeDefinitionListType {
        /// <summary>
        /// XmlElement("types") writes the array as repeated types elements directly inside the
        /// list, with no wrapping array element.
        /// </summary>
        [XmlElement("types")] public cmisTypeDefinitionType[] types;
        /// <summary>
        /// hasMoreItems and numItems carry the paging state; numItems is kept as text, so a caller
        /// parses it before counting with it.
        /// </summary>
        public bool hasMoreItems;
        public string numItems;
    }

    [XmlType(Namespace = CmisNs.Messaging)]
    public class cmisTypeContainer {
        /// <summary>
        /// type holds one definition and children holds its subtypes, each again a container, so a
        /// descendants result nests as deep as the service returns it.
        /// </summary>
        public cmisTypeDefinitionType type;
        [XmlElement("children")] public cmisTypeContainer[] children;
    }

    /// <summary>
    /// Each message contract is wrapped: the body is one element named by WrapperName in the
    /// Messaging namespace, with the members inside it. Order fixes the sequence of those members,
    /// so renumbering a member reorders the elements sent.
    /// </summary>
    [MessageContract(WrapperName = "getRepositories", WrapperNamespace = CmisNs.Messaging, IsWrapped = true)]
    public class getRepositoriesRequest {
        /// <summary>
        /// getRepositories carries no argument of its own; the extension is its only body member.
        /// </summary>
        [MessageBodyMember(Namespace = CmisNs.Messaging, Order = 0)] public cmisExtensionType extension;
    }

    [MessageContract(WrapperName = "getRepositoriesResponse", WrapperNamespace = CmisNs.Messaging, IsWrapped = true)]
    public class getRepositoriesResponse {
        /// <summary>
        /// With XmlElement, the repositories arrive as repeated repositories elements directly in
        /// the wrapper.
        /// </summary>
        [MessageBodyMember(Namespace = CmisNs.Messaging, Order = 0)] [XmlElement("repositories")] public cmisRepositoryEntryType[] repositories;
    }

    [MessageContract(WrapperName = "getRepositoryInfo", WrapperNamespace = CmisNs.Messaging, IsWrapped = true)]
    public class getRepositoryInfoRequest {
        /// <summary>
        /// Takes an id like those getRepositories returns; every type operation below also takes it
        /// as its first member.
        /// </summary>
        [MessageBodyMember(Namespace = CmisNs.Messaging, Order = 0)] public string repositoryId;
        [MessageBodyMember(Namespace = CmisNs.Messaging, Order = 1)] public cmisExtensionType extension;
    }

    [MessageContract(WrapperName = "getRepositoryInfoResponse", WrapperNamespace = CmisNs.Messaging, IsWrapped = true)]
    public class getRepositoryInfoResponse {
        [MessageBodyMember(Namespace = CmisNs.Messaging, Order = 0)] public cmisRepositoryInfoType repositoryInfo;
    }

    [MessageContract(WrapperName = "getTypeChildren", WrapperNamespace = CmisNs.Messaging, IsWrapped = true)]
    public class getTypeChildrenRequest {
        [MessageBodyMember(Namespace = CmisNs.Messaging, Order = 0)] public string repositoryId;
        [MessageBodyMember(Namespace = CmisNs.Messaging, Order = 1)] public string typeId;
        [MessageBodyMember(Namespace = CmisNs.Messaging, Order = 2)] public bool? includePropertyDefinitions;
        /// <summary>
        /// maxItems and skipCount page through the children and are strings, like numItems. With
        /// hasMoreItems in the response, a caller asks for the next page by raising skipCount by
        /// the number received.
        /// </summary>
        [MessageBodyMember(Namespace = CmisNs.Messaging, Order = 3)] public string maxItems;
        [MessageBodyMember(Namespace = CmisNs.Messaging, Order = 4)] public string skipCount;
        [MessageBodyMember(Namespace = CmisNs.Messaging, Order = 5)] public cmisExtensionType extension;
    }

    [MessageContract(WrapperName = "getTypeChildrenResponse", WrapperNamespace = CmisNs.Messaging, IsWrapped = true)]
    public class getTypeChildrenResponse {
        [MessageBodyMember(Namespace = CmisNs.Messaging, Order = 0)] public cmisTypeDefinitionListType types;
    }

    [MessageContract(WrapperName = "getTypeDescendants", WrapperNamespace = CmisNs.Messaging, IsWrapped = true)]
    public class getTypeDescendantsRequest {
        [MessageBodyMember(Namespace = CmisNs.Messaging, Order = 0)] public string repositoryId;
        [MessageBodyMember(Namespace = CmisNs.Messaging, Order = 1)] public string typeId;
        /// <summary>
        /// depth is a string as well, like maxItems.
        /// </summary>
        [MessageBodyMember(Namespace = CmisNs.Messaging, Order = 2)] public string depth;
        [MessageBodyMember(Namespace = CmisNs.Messaging, Order = 3)] public bool? includePropertyDefinitions;
        [MessageBodyMember(Namespace = CmisNs.Messaging, Order = 4)] public cmisExtensionType extension;
    }

    [MessageContract(WrapperName = "getTypeDescendantsResponse", WrapperNamespace = CmisNs.Messaging, IsWrapped = true)]
    public class getTypeDescendantsResponse {
        /// <summary>
        /// getTypeChildren returns one flat list. The descendants response is instead an array of
        /// containers, each with its own children.
        /// </summary>
        [MessageBodyMember(Namespace = CmisNs.Messaging, Order = 0)] [XmlElement("types")] public cmisTypeContainer[] types;
    }

    [MessageContract(WrapperName = "getTypeDefinition", WrapperNamespace = CmisNs.Messaging, IsWrapped = true)]
    public class getTypeDefinitionRequest {
        [MessageBodyMember(Namespace = CmisNs.Messaging, Order = 0)] public string repositoryId;
        [MessageBodyMember(Namespace = CmisNs.Messaging, Order = 1)] public string typeId;
        [MessageBodyMember(Namespace = CmisNs.Messaging, Order = 2)] public cmisExtensionType extension;
    }

    [MessageContract(WrapperName = "getTypeDefinitionResponse", WrapperNamespace = CmisNs.Messaging, IsWrapped = true)]
    public class getTypeDefinitionResponse {
        [MessageBodyMember(Namespace = CmisNs.Messaging, Order = 0)] public cmisTypeDefinitionType type;
    }

    [MessageContract(WrapperName = "createType", WrapperNamespace = CmisNs.Messaging, IsWrapped = true)]
    public class createTypeRequest {
        [MessageBodyMember(Namespace = CmisNs.Messaging, Order = 0)] public string repositoryId;
        /// <summary>
        /// createType and updateType send a whole cmisTypeDefinitionType, so only its six mapped
        /// members reach the service. The response carries a type definition back.
        /// </summary>
        [MessageBodyMember(Namespace = CmisNs.Messaging, Order = 1)] public cmisTypeDefinitionType type;
        [MessageBodyMember(Namespace = CmisNs.Messaging, Order = 2)] public cmisExtensionType extension;
    }

    [MessageContract(WrapperName = "createTypeResponse", WrapperNamespace = CmisNs.Messaging, IsWrapped = true)]
    public class createTypeResponse {
        [MessageBodyMember(Namespace = CmisNs.Messaging, Order = 0)] public cmisTypeDefinitionType type;
    }

    [MessageContract(WrapperName = "updateType", WrapperNamespace = CmisNs.Messaging, IsWrapped = true)]
    public class updateTypeRequest {
        [MessageBodyMember(Namespace = CmisNs.Messaging, Order = 0)] public string repositoryId;
        [MessageBodyMember(Namespace = CmisNs.Messaging, Order = 1)] public cmisTypeDefinitionType type;
        [MessageBodyMember(Namespace = CmisNs.Messaging, Order = 2)] public cmisExtensionType extension;
    }

    [MessageContract(WrapperName = "updateTypeResponse", WrapperNamespace = CmisNs.Messaging, IsWrapped = true)]
    public class updateTypeResponse {
        [MessageBodyMember(Namespace = CmisNs.Messaging, Order = 0)] public cmisTypeDefinitionType type;
    }

    [MessageContract(WrapperName = "deleteType", WrapperNamespace = CmisNs.Messaging, IsWrapped = true)]
    public class deleteTypeRequest {
        [MessageBodyMember(Namespace = CmisNs.Messaging, Order = 0)] public string repositoryId;
        [MessageBodyMember(Namespace = CmisNs.Messaging, Order = 1)] public string typeId;
        [MessageBodyMember(Namespace = CmisNs.Messaging, Order = 2)] public cmisExtensionType extension;
    }

    [MessageContract(WrapperName = "deleteTypeResponse", WrapperNamespace = CmisNs.Messaging, IsWrapped = true)]
    public class deleteTypeResponse {
        /// <summary>
        /// deleteType's response carries nothing beyond the extension.
        /// </summary>
        [MessageBodyMember(Namespace = CmisNs.Messaging, Order = 0)] public cmisExtensionType extension;
    }
}
