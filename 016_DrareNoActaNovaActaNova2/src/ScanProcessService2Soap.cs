// The service contract and data types of the scan-registration service 2.0 that ScanProcessService2SoapClient
// calls, with only the members its calls and the registration of a scan carry.
namespace DrareNo.ActaNova.ActaNova2 {
    using System.ServiceModel;
    using System.Xml.Serialization;

    /// <summary>
    /// The contract, the types and the message wrappers below all name this one XML namespace, so
    /// the elements sent carry the namespace the service expects.
    /// </summary>
    internal static class ScanNs {
        public const string Service = "http://www.rubicon-it.com/actaNova/client/webservices/ScanProcessService/2.0";
    }

    /// <summary>
    /// ConfigurationName picks the endpoint entry in the client configuration, and
    /// XmlSerializerFormat makes the public fields below serialize through XmlSerializer.
    /// </summary>
    [ServiceContract(Namespace = ScanNs.Service, ConfigurationName = "ActaNova2.ScanProcessService2Soap")]
    [XmlSerializerFormat]
    public interface ScanProcessService2Soap {
        /// <summary>
        /// Registers a whole batch of scans for one receiving group; its response has no body
        /// members.
        /// </summary>
        [OperationContract] RegisterIncomingsFromScanResponse RegisterIncomingsFromScan(RegisterIncomingsFromScanRequest request);
        [OperationContract] RegisterIncomingFromScanResponse RegisterIncomingFromScan(RegisterIncomingFromScanRequest request);
        [OperationContract] GetGroupsForRequestingUserResponse GetGroupsForRequestingUser(GetGroupsForRequestingUserRequest request);
        /// <summary>
        /// Takes no argument and returns a plain bool, without a message contract or user header.
        /// </summary>
        [OperationContract] bool UsesWindowsAuthentication();
        [OperationContract] ExistsUserForRequestResponse ExistsUserForRequest(ExistsUserForRequestRequest request);
    }

    /// <summary>
    /// Sent as a SOAP header, not in the body, by each request that has a UserSoapHeader member.
    /// </summary>
    [XmlType(Namespace = ScanNs.Service)]
    public class UserSoapHeader {
        public string UserName;
    }

    /// <summary>
    /// The same type is both the result of GetGroupsForRequestingUser and the receivingGroup of the
    /// two register requests.
    /// </summary>
    [XmlType(Namespace = ScanNs.Service)]
    public class DomainObjectProxy {
        public string ID;
        public string DisplayName;
    }

    [XmlType(Namespace = ScanNs.Service)]
    public class Incoming2 {
        public string Subject;
        public IncomingTypeType IncomingType;
        public string FileName;
        /// <summary>
        /// XmlSerializer writes the byte array as base64 text, so the message grows by about a
        /// third of the file's size.
        /// </summary>
        public byte[] Content;
    }

    /// <summary>
    /// IsWrapped puts the body members inside one element named by WrapperName, and Order fixes
    /// their sequence: batch first, then receivingGroup.
    /// </summary>
    [MessageContract(WrapperName = "RegisterIncomingsFromScan", WrapperNamespace = ScanNs.Service, IsWrapped = true)]
    public class RegisterIncomingsFromScanRequest {
        [MessageHeader(Namespace = ScanNs.Service)] public UserSoapHeader UserSoapHeader;
        [MessageBodyMember(Namespace = ScanNs.Service, Order = 0)] public Incoming2[] batch;
        [MessageBodyMember(Namespace = ScanNs.Service, Order = 1)] public DomainObjectProxy receivingGroup;
    }

    [MessageContract(WrapperName = "RegisterIncomingsFromScanResponse", WrapperNamespace = ScanNs.Service, IsWrapped = true)]
    public class RegisterIncomingsFromScanResponse {
    }

    /// <summary>
    /// The single-scan form of the request above, with scannedIncoming in place of the batch.
    /// </summary>
    [MessageContract(WrapperName = "RegisterIncomingFromScan", WrapperNamespace = ScanNs.Service, IsWrapped = true)]
    public class RegisterIncomingFromScanRequest {
        [MessageHeader(Namespace = ScanNs.Service)] public UserSoapHeader UserSoapHeader;
        [MessageBodyMember(Namespace = ScanNs.Service, Order = 0)] public Incoming2 scannedIncoming;
        [MessageBodyMember(Namespace = ScanNs.Service, Order = 1)] public DomainObjectProxy receivingGroup;
    }

    [MessageContract(WrapperName = "RegisterIncomingFromScanResponse", WrapperNamespace = ScanNs.Service, IsWrapped = true)]
    public class RegisterIncomingFromScanResponse {
        [MessageBodyMember(Namespace = ScanNs.Service, Order = 0)] public string RegisterIncomingFromScanResult;
    }

    /// <summary>
    /// Has no body members, so the user header is its only content.
    /// </summary>
    [MessageContract(WrapperName = "GetGroupsForRequestingUser", WrapperNamespace = ScanNs.Service, IsWrapped = true)]
    public class GetGroupsForRequestingUserRequest {
        [MessageHeader(Namespace = ScanNs.Service)] public UserSoapHeader UserSoapHeader;
    }

    [MessageContract(WrapperName = "GetGroupsForRequestingUserResponse", WrapperNamespace = ScanNs.Service, IsWrapped = true)]
    public class GetGroupsForRequestingUserResponse {
        [MessageBodyMember(Namespace = ScanNs.Service, Order = 0)] public DomainObjectProxy[] GetGroupsForRequestingUserResult;
    }

    [MessageContract(WrapperName = "ExistsUserForRequest", WrapperNamespace = ScanNs.Service, IsWrapped = true)]
    public class ExistsUserForRequestRequest {
        [MessageHeader(Namespace = ScanNs.Service)] public UserSoapHeader UserSoapHeader;
    }

    [MessageContract(WrapperName = "ExistsUserForRequestResponse", WrapperNamespace = ScanNs.Service, IsWrapped = true)]
    public class ExistsUserForRequestResponse {
        [MessageBodyMember(Namespace = ScanNs.Service, Order = 0)] public bool ExistsUserForRequestResult;
    }
}
