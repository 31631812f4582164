namespace DrareNo.ActaNova.ActaNova2 {
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.7.2612.0")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://www.rubicon-it.com/actaNova/client/webservices/ScanProcessService/2.0")]
    public enum IncomingTypeType {
        
        /// <remarks/>
        Incoming,
        
        /// <remarks/>
        CitizenConcern,
    }

    /// <remarks/>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public class ScanProcessService2SoapClient : System.ServiceModel.ClientBase<DrareNo.ActaNova.ActaNova2.ScanProcessService2Soap>, DrareNo.ActaNova.ActaNova2.ScanProcessService2Soap {
        
        /// <remarks/>
        public ScanProcessService2SoapClient() {
        }
        
        /// <remarks/>
        public ScanProcessService2SoapClient(string endpointConfigurationName) : 
                base(endpointConfigurationName) {
        }
        
        /// <remarks/>
        public ScanProcessService2SoapClient(string endpointConfigurationName, string remoteAddress) : 
                base(endpointConfigurationName, remoteAddress) {
        }
        
        /// <remarks/>
        public ScanProcessService2SoapClient(string endpointConfigurationName, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(endpointConfigurationName, remoteAddress) {
        }
        
        /// <remarks/>
        public ScanProcessService2SoapClient(System.ServiceModel.Channels.Binding binding, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(binding, remoteAddress) {
        }
        
        /// <remarks/>
        public void RegisterIncomingsFromScan(DrareNo.ActaNova.ActaNova2.UserSoapHeader UserSoapHeader, DrareNo.ActaNova.ActaNova2.Incoming2[] batch, DrareNo.ActaNova.ActaNova2.DomainObjectProxy receivingGroup) {
            DrareNo.ActaNova.ActaNova2.RegisterIncomingsFromScanRequest inValue = new DrareNo.ActaNova.ActaNova2.RegisterIncomingsFromScanRequest();
            inValue.UserSoapHeader = UserSoapHeader;
            inValue.batch = batch;
            inValue.receivingGroup = receivingGroup;
            DrareNo.ActaNova.ActaNova2.RegisterIncomingsFromScanResponse retVal = ((DrareNo.ActaNova.ActaNova2.ScanProcessService2Soap)(this)).RegisterIncomingsFromScan(inValue);
        }
        
        /// <remarks/>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        DrareNo.ActaNova.ActaNova2.RegisterIncomingsFromScanResponse DrareNo.ActaNova.ActaNova2.ScanProcessService2Soap.RegisterIncomingsFromScan(DrareNo.ActaNova.ActaNova2.RegisterIncomingsFromScanRequest request) {
            return base.Channel.RegisterIncomingsFromScan(request);
        }
        
        /// <remarks/>
        public string RegisterIncomingFromScan(DrareNo.ActaNova.ActaNova2.UserSoapHeader UserSoapHeader, DrareNo.ActaNova.ActaNova2.Incoming2 scannedIncoming, DrareNo.ActaNova.ActaNova2.DomainObjectProxy receivingGroup) {
            DrareNo.ActaNova.ActaNova2.RegisterIncomingFromScanRequest inValue = new DrareNo.ActaNova.ActaNova2.RegisterIncomingFromScanRequest();
            inValue.UserSoapHeader = UserSoapHeader;
            inValue.scannedIncoming = scannedIncoming;
            inValue.receivingGroup = receivingGroup;
            DrareNo.ActaNova.ActaNova2.RegisterIncomingFromScanResponse retVal = ((DrareNo.ActaNova.ActaNova2.ScanProcessService2Soap)(this)).RegisterIncomingFromScan(inValue);
            return retVal.RegisterIncomingFromScanResult;
        }
        
        /// <remarks/>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        DrareNo.ActaNova.ActaNova2.RegisterIncomingFromScanResponse DrareNo.ActaNova.ActaNova2.ScanProcessService2Soap.RegisterIncomingFromScan(DrareNo.ActaNova.ActaNova2.RegisterIncomingFromScanRequest request) {
            return base.Channel.RegisterIncomingFromScan(request);
        }
        
        /// <remarks/>
        public DrareNo.ActaNova.ActaNova2.DomainObjectProxy[] GetGroupsForRequestingUser(DrareNo.ActaNova.ActaNova2.UserSoapHeader UserSoapHeader) {
            DrareNo.ActaNova.ActaNova2.GetGroupsForRequestingUserRequest inValue = new DrareNo.ActaNova.ActaNova2.GetGroupsForRequestingUserRequest();
            inValue.UserSoapHeader = UserSoapHeader;
            DrareNo.ActaNova.ActaNova2.GetGroupsForRequestingUserResponse retVal = ((DrareNo.ActaNova.ActaNova2.ScanProcessService2Soap)(this)).GetGroupsForRequestingUser(inValue);
            return retVal.GetGroupsForRequestingUserResult;
        }
        
        /// <remarks/>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        DrareNo.ActaNova.ActaNova2.GetGroupsForRequestingUserResponse DrareNo.ActaNova.ActaNova2.ScanProcessService2Soap.GetGroupsForRequestingUser(DrareNo.ActaNova.ActaNova2.GetGroupsForRequestingUserRequest request) {
            return base.Channel.GetGroupsForRequestingUser(request);
        }
        
        /// <remarks/>
        public bool UsesWindowsAuthentication() {
            return base.Channel.UsesWindowsAuthentication();
        }
        
        /// <remarks/>
        public bool ExistsUserForRequest(DrareNo.ActaNova.ActaNova2.UserSoapHeader UserSoapHeader) {
            DrareNo.ActaNova.ActaNova2.ExistsUserForRequestRequest inValue = new DrareNo.ActaNova.ActaNova2.ExistsUserForRequestRequest();
            inValue.UserSoapHeader = UserSoapHeader;
            DrareNo.ActaNova.ActaNova2.ExistsUserForRequestResponse retVal = ((DrareNo.ActaNova.ActaNova2.ScanProcessService2Soap)(this)).ExistsUserForRequest(inValue);
            return retVal.ExistsUserForRequestResult;
        }
        
        /// <remarks/>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        DrareNo.ActaNova.ActaNova2.ExistsUserForRequestResponse DrareNo.ActaNova.ActaNova2.ScanProcessService2Soap.ExistsUserForRequest(DrareNo.ActaNova.ActaNova2.ExistsUserForRequestRequest request) {
            return base.Channel.ExistsUserForRequest(request);
        }
    }
}
