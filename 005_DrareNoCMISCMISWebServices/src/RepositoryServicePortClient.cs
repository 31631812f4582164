namespace DrareNo.CMIS.CMISWebServices {
    using System.Diagnostics;
    
    
    /// <remarks/>
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    public class RepositoryServicePortClient : System.ServiceModel.ClientBase<DrareNo.CMIS.CMISWebServices.RepositoryServicePort>, DrareNo.CMIS.CMISWebServices.RepositoryServicePort {
        /// <remarks/>
        public RepositoryServicePortClient() {
        }
        
        /// <remarks/>
        public RepositoryServicePortClient(string endpointConfigurationName) : 
                base(endpointConfigurationName) {
        }
        
        /// <remarks/>
        public RepositoryServicePortClient(string endpointConfigurationName, string remoteAddress) : 
                base(endpointConfigurationName, remoteAddress) {
        }
        
        /// <remarks/>
        public RepositoryServicePortClient(string endpointConfigurationName, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(endpointConfigurationName, remoteAddress) {
        }
        
        /// <remarks/>
        public RepositoryServicePortClient(System.ServiceModel.Channels.Binding binding, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(binding, remoteAddress) {
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        DrareNo.CMIS.CMISWebServices.getRepositoriesResponse DrareNo.CMIS.CMISWebServices.RepositoryServicePort.getRepositories(DrareNo.CMIS.CMISWebServices.getRepositoriesRequest request) {
            return base.Channel.getRepositories(request);
        }
        
        /// <remarks/>
        public DrareNo.CMIS.CMISWebServices.cmisRepositoryEntryType[] getRepositories(DrareNo.CMIS.CMISWebServices.cmisExtensionType extension) {
            DrareNo.CMIS.CMISWebServices.getRepositoriesRequest inValue = new DrareNo.CMIS.CMISWebServices.getRepositoriesRequest();
            inValue.extension = extension;
            DrareNo.CMIS.CMISWebServices.getRepositoriesResponse retVal = ((DrareNo.CMIS.CMISWebServices.RepositoryServicePort)(this)).getRepositories(inValue);
            return retVal.repositories;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        DrareNo.CMIS.CMISWebServices.getRepositoryInfoResponse DrareNo.CMIS.CMISWebServices.RepositoryServicePort.getRepositoryInfo(DrareNo.CMIS.CMISWebServices.getRepositoryInfoRequest request) {
            return base.Channel.getRepositoryInfo(request);
        }
        
        /// <remarks/>
        public DrareNo.CMIS.CMISWebServices.cmisRepositoryInfoType getRepositoryInfo(string repositoryId, DrareNo.CMIS.CMISWebServices.cmisExtensionType extension) {
            DrareNo.CMIS.CMISWebServices.getRepositoryInfoRequest inValue = new DrareNo.CMIS.CMISWebServices.getRepositoryInfoRequest();
            inValue.repositoryId = repositoryId;
            inValue.extension = extension;
            DrareNo.CMIS.CMISWebServices.getRepositoryInfoResponse retVal = ((DrareNo.CMIS.CMISWebServices.RepositoryServicePort)(this)).getRepositoryInfo(inValue);
            return retVal.repositoryInfo;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        DrareNo.CMIS.CMISWebServices.getTypeChildrenResponse DrareNo.CMIS.CMISWebServices.RepositoryServicePort.getTypeChildren(DrareNo.CMIS.CMISWebServices.getTypeChildrenRequest request) {
            return base.Channel.getTypeChildren(request);
        }
        
        /// <remarks/>
        public DrareNo.CMIS.CMISWebServices.cmisTypeDefinitionListType getTypeChildren(string repositoryId, string typeId, System.Nullable<bool> includePropertyDefinitions, string maxItems, string skipCount, DrareNo.CMIS.CMISWebServices.cmisExtensionType extension) {
            DrareNo.CMIS.CMISWebServices.getTypeChildrenRequest inValue = new DrareNo.CMIS.CMISWebServices.getTypeChildrenRequest();
            inValue.repositoryId = repositoryId;
            inValue.typeId = typeId;
            inValue.includePropertyDefinitions = includePropertyDefinitions;
            inValue.maxItems = maxItems;
            inValue.skipCount = skipCount;
            inValue.extension = extension;
            DrareNo.CMIS.CMISWebServices.getTypeChildrenResponse retVal = ((DrareNo.CMIS.CMISWebServices.RepositoryServicePort)(this)).getTypeChildren(inValue);
            return retVal.types;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        DrareNo.CMIS.CMISWebServices.getTypeDescendantsResponse DrareNo.CMIS.CMISWebServices.RepositoryServicePort.getTypeDescendants(DrareNo.CMIS.CMISWebServices.getTypeDescendantsRequest request) {
            return base.Channel.getTypeDescendants(request);
        }
        
        /// <remarks/>
        public DrareNo.CMIS.CMISWebServices.cmisTypeContainer[] getTypeDescendants(string repositoryId, string typeId, string depth, System.Nullable<bool> includePropertyDefinitions, DrareNo.CMIS.CMISWebServices.cmisExtensionType extension) {
            DrareNo.CMIS.CMISWebServices.getTypeDescendantsRequest inValue = new DrareNo.CMIS.CMISWebServices.getTypeDescendantsRequest();
            inValue.repositoryId = repositoryId;
            inValue.typeId = typeId;
            inValue.depth = depth;
            inValue.includePropertyDefinitions = includePropertyDefinitions;
            inValue.extension = extension;
            DrareNo.CMIS.CMISWebServices.getTypeDescendantsResponse retVal = ((DrareNo.CMIS.CMISWebServices.RepositoryServicePort)(this)).getTypeDescendants(inValue);
            return retVal.types;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        DrareNo.CMIS.CMISWebServices.getTypeDefinitionResponse DrareNo.CMIS.CMISWebServices.RepositoryServicePort.getTypeDefinition(DrareNo.CMIS.CMISWebServices.getTypeDefinitionRequest request) {
            return base.Channel.getTypeDefinition(request);
        }
        
        /// <remarks/>
        public DrareNo.CMIS.CMISWebServices.cmisTypeDefinitionType getTypeDefinition(string repositoryId, string typeId, DrareNo.CMIS.CMISWebServices.cmisExtensionType extension) {
            DrareNo.CMIS.CMISWebServices.getTypeDefinitionRequest inValue = new DrareNo.CMIS.CMISWebServices.getTypeDefinitionRequest();
            inValue.repositoryId = repositoryId;
            inValue.typeId = typeId;
            inValue.extension = extension;
            DrareNo.CMIS.CMISWebServices.getTypeDefinitionResponse retVal = ((DrareNo.CMIS.CMISWebServices.RepositoryServicePort)(this)).getTypeDefinition(inValue);
            return retVal.type;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        DrareNo.CMIS.CMISWebServices.createTypeResponse DrareNo.CMIS.CMISWebServices.RepositoryServicePort.createType(DrareNo.CMIS.CMISWebServices.createTypeRequest request) {
            return base.Channel.createType(request);
        }
        
        /// <remarks/>
        public void createType(string repositoryId, ref DrareNo.CMIS.CMISWebServices.cmisTypeDefinitionType type, DrareNo.CMIS.CMISWebServices.cmisExtensionType extension) {
            DrareNo.CMIS.CMISWebServices.createTypeRequest inValue = new DrareNo.CMIS.CMISWebServices.createTypeRequest();
            inValue.repositoryId = repositoryId;
            inValue.type = type;
            inValue.extension = extension;
            DrareNo.CMIS.CMISWebServices.createTypeResponse retVal = ((DrareNo.CMIS.CMISWebServices.RepositoryServicePort)(this)).createType(inValue);
            type = retVal.type;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        DrareNo.CMIS.CMISWebServices.updateTypeResponse DrareNo.CMIS.CMISWebServices.RepositoryServicePort.updateType(DrareNo.CMIS.CMISWebServices.updateTypeRequest request) {
            return base.Channel.updateType(request);
        }
        
        /// <remarks/>
        public void updateType(string repositoryId, ref DrareNo.CMIS.CMISWebServices.cmisTypeDefinitionType type, DrareNo.CMIS.CMISWebServices.cmisExtensionType extension) {
            DrareNo.CMIS.CMISWebServices.updateTypeRequest inValue = new DrareNo.CMIS.CMISWebServices.updateTypeRequest();
            inValue.repositoryId = repositoryId;
            inValue.type = type;
            inValue.extension = extension;
            DrareNo.CMIS.CMISWebServices.updateTypeResponse retVal = ((DrareNo.CMIS.CMISWebServices.RepositoryServicePort)(this)).updateType(inValue);
            type = retVal.type;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        DrareNo.CMIS.CMISWebServices.deleteTypeResponse DrareNo.CMIS.CMISWebServices.RepositoryServicePort.deleteType(DrareNo.CMIS.CMISWebServices.deleteTypeRequest request) {
            return base.Channel.deleteType(request);
        }
        
        /// <remarks/>
        public void deleteType(string repositoryId, string typeId, ref DrareNo.CMIS.CMISWebServices.cmisExtensionType extension) {
            DrareNo.CMIS.CMISWebServices.deleteTypeRequest inValue = new DrareNo.CMIS.CMISWebServices.deleteTypeRequest();
            inValue.repositoryId = repositoryId;
            inValue.typeId = typeId;
            inValue.extension = extension;
            DrareNo.CMIS.CMISWebServices.deleteTypeResponse retVal = ((DrareNo.CMIS.CMISWebServices.RepositoryServicePort)(this)).deleteType(inValue);
            extension = retVal.extension;
        }
    }
}
