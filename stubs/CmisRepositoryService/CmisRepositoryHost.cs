// Stands in for a CMIS 1.1 repository server (not to be had): a WCF host of the RepositoryService type operations
// on 127.0.0.1 over BasicHttpBinding, answering from an in-memory repository with the two base types.
// Refusals go back as faults that carry their message (Mono 6.8 sends them as FaultException<ExceptionDetail>).
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.ServiceModel;
using DrareNo.CMIS.CMISWebServices;

namespace CmisRepositoryService
{
    public sealed class CmisRepositoryHost : IDisposable
    {
        private readonly ServiceHost _host;

        public string Uri { get; private set; }

        public CmisRepositoryHost()
        {
            TcpListener l = new TcpListener(IPAddress.Loopback, 0);
            l.Start();
            int port = ((IPEndPoint)l.LocalEndpoint).Port;
            l.Stop();
            Uri = "http://127.0.0.1:" + port + "/RepositoryService";
            _host = new ServiceHost(new Repository("repo1", "Stand-in repository"), new Uri(Uri));
            _host.AddServiceEndpoint(typeof(RepositoryServicePort), new BasicHttpBinding(), string.Empty);
            _host.Open();
        }

        public void Dispose()
        {
            _host.Close();
        }

        public static void Main(string[] args)
        {
            using (CmisRepositoryHost h = new CmisRepositoryHost())
            {
                Console.WriteLine("CMIS repository stand-in at " + h.Uri);
                Console.ReadLine();
            }
        }
    }

    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single, ConcurrencyMode = ConcurrencyMode.Single, IncludeExceptionDetailInFaults = true)]
    internal class Repository : RepositoryServicePort
    {
        private readonly string _id, _name;
        private readonly Dictionary<string, cmisTypeDefinitionType> _types = new Dictionary<string, cmisTypeDefinitionType>();

        public Repository(string id, string name)
        {
            _id = id;
            _name = name;
            foreach (string b in new[] { "cmis:document", "cmis:folder" })
                _types[b] = new cmisTypeDefinitionType { id = b, localName = b.Substring(5), displayName = b.Substring(5), baseId = b };
        }

        private static FaultException Fault(string type, string message) { return new FaultException(message, new FaultCode(type)); }

        private void CheckRepository(string repositoryId)
        {
            if (repositoryId != _id) throw Fault("objectNotFound", "unknown repository " + repositoryId);
        }

        private cmisTypeDefinitionType Type(string typeId)
        {
            cmisTypeDefinitionType t;
            if (typeId == null || !_types.TryGetValue(typeId, out t)) throw Fault("objectNotFound", "unknown type " + typeId);
            return t;
        }

        private IEnumerable<cmisTypeDefinitionType> Children(string typeId)
        {
            return _types.Values.Where(t => t.parentId == typeId).OrderBy(t => t.id);
        }

        private cmisTypeContainer[] Tree(string typeId, int depth)
        {
            return Children(typeId).Select(t => new cmisTypeContainer { type = t, children = depth == 1 ? null : Tree(t.id, depth - 1) }).ToArray();
        }

        public getRepositoriesResponse getRepositories(getRepositoriesRequest request)
        {
            return new getRepositoriesResponse { repositories = new[] { new cmisRepositoryEntryType { repositoryId = _id, repositoryName = _name } } };
        }

        public getRepositoryInfoResponse getRepositoryInfo(getRepositoryInfoRequest request)
        {
            CheckRepository(request.repositoryId);
            return new getRepositoryInfoResponse { repositoryInfo = new cmisRepositoryInfoType { repositoryId = _id, repositoryName = _name, repositoryDescription = _name, rootFolderId = "root", cmisVersionSupported = "1.1" } };
        }

        public getTypeChildrenResponse getTypeChildren(getTypeChildrenRequest request)
        {
            CheckRepository(request.repositoryId);
            if (request.typeId != null) Type(request.typeId);
            List<cmisTypeDefinitionType> all = Children(request.typeId).ToList();
            int skip = string.IsNullOrEmpty(request.skipCount) ? 0 : int.Parse(request.skipCount);
            int max = string.IsNullOrEmpty(request.maxItems) ? int.MaxValue : int.Parse(request.maxItems);
            cmisTypeDefinitionType[] page = all.Skip(skip).Take(max).ToArray();
            return new getTypeChildrenResponse { types = new cmisTypeDefinitionListType { types = page, hasMoreItems = skip + page.Length < all.Count, numItems = all.Count.ToString() } };
        }

        public getTypeDescendantsResponse getTypeDescendants(getTypeDescendantsRequest request)
        {
            CheckRepository(request.repositoryId);
            if (request.typeId != null) Type(request.typeId);
            int depth = string.IsNullOrEmpty(request.depth) ? -1 : int.Parse(request.depth);
            if (depth == 0) throw Fault("invalidArgument", "depth must not be 0");
            return new getTypeDescendantsResponse { types = Tree(request.typeId, depth) };
        }

        public getTypeDefinitionResponse getTypeDefinition(getTypeDefinitionRequest request)
        {
            CheckRepository(request.repositoryId);
            return new getTypeDefinitionResponse { type = Type(request.typeId) };
        }

        public createTypeResponse createType(createTypeRequest request)
        {
            CheckRepository(request.repositoryId);
            cmisTypeDefinitionType t = request.type;
            cmisTypeDefinitionType parent = Type(t.parentId);
            if (string.IsNullOrEmpty(t.id) || _types.ContainsKey(t.id)) throw Fault("constraint", "type id missing or taken: " + t.id);
            t.baseId = parent.baseId;
            _types[t.id] = t;
            return new createTypeResponse { type = t };
        }

        public updateTypeResponse updateType(updateTypeRequest request)
        {
            CheckRepository(request.repositoryId);
            cmisTypeDefinitionType t = Type(request.type.id);
            if (t.parentId == null) throw Fault("constraint", "a base type can't be updated");
            t.displayName = request.type.displayName;
            t.description = request.type.description;
            return new updateTypeResponse { type = t };
        }

        public deleteTypeResponse deleteType(deleteTypeRequest request)
        {
            CheckRepository(request.repositoryId);
            cmisTypeDefinitionType t = Type(request.typeId);
            if (t.parentId == null || Children(t.id).Any()) throw Fault("constraint", "type " + t.id + " is a base type or has subtypes");
            _types.Remove(t.id);
            return new deleteTypeResponse { extension = request.extension };
        }
    }
}
