/*
 * Calls the generated CMIS repository-service client against an in-process host serving one
 * repository, "repo1". Each test gets a new host, so types created by one test are not seen by
 * another. `Create` registers a type definition through the client. Tests then read, page, update
 * and delete types through the same client.
 */
using System;
using System.ServiceModel;
using CmisRepositoryService;
using DrareNo.CMIS.CMISWebServices;
using Xunit;

namespace DrareNo.CMIS.Tests
{
    public class RepositoryServicePortClientTests : IDisposable
    {
        private readonly CmisRepositoryHost _host = new CmisRepositoryHost();
        private readonly RepositoryServicePortClient _client;

        public RepositoryServicePortClientTests()
        {
            _client = new RepositoryServicePortClient(new BasicHttpBinding(), new EndpointAddress(_host.Uri));
        }

        public void Dispose()
        {
            _client.Abort();
            _host.Dispose();
        }

        /// <summary>
        /// `createType` passes the definition by ref, so `t` is replaced by the server's stored
        /// version; that is why `baseId` is filled in on the returned value.
        /// </summary>
        private cmisTypeDefinitionType Create(string id, string parentId)
        {
            cmisTypeDefinitionType t = new cmisTypeDefinitionType { id = id, displayName = id, parentId = parentId };
            _client.createType("repo1", ref t, null);
            return t;
        }

        [Fact]
        public void GetRepositoriesListsTheRepository()
        {
            // The null argument is the optional extension element that every call here accepts.
            cmisRepositoryEntryType[] repos = _client.getRepositories(null);
            Assert.Equal("repo1", Assert.Single(repos).repositoryId);
        }

        [Fact]
        public void GetRepositoryInfoDescribesTheRepository()
        {
            Assert.Equal("1.1", _client.getRepositoryInfo("repo1", null).cmisVersionSupported);
        }

        [Fact]
        public void GetTypeChildrenPagesTheSubtypes()
        {
            Create("inv:a", "cmis:document");
            Create("inv:b", "cmis:document");
            // The arguments are includePropertyDefinitions = false, maxItems "1" and skipCount
            // "1". Of the two subtypes a and b, skipping one and taking one gives b. `numItems`
            // still counts both ("2"), and nothing follows b, so `hasMoreItems` is false.
            cmisTypeDefinitionListType page = _client.getTypeChildren("repo1", "cmis:document", false, "1", "1", null);
            Assert.Equal("inv:b", Assert.Single(page.types).id);
            Assert.Equal("2", page.numItems);
            Assert.False(page.hasMoreItems);
        }

        [Fact]
        public void GetTypeDescendantsReturnsTheTree()
        {
            Create("inv:a", "cmis:document");
            Create("inv:a1", "inv:a");
            // Depth "-1" asks for all levels. The result is one container for inv:a whose single
            // child is inv:a1.
            cmisTypeContainer[] tree = _client.getTypeDescendants("repo1", "cmis:document", "-1", false, null);
            Assert.Equal("inv:a1", Assert.Single(Assert.Single(tree).children).type.id);
        }

        [Fact]
        public void GetTypeDefinitionOfABaseType()
        {
            // A base type's `baseId` is its own ID.
            Assert.Equal("cmis:folder", _client.getTypeDefinition("repo1", "cmis:folder", null).baseId);
        }

        [Fact]
        public void CreateTypeReturnsTheStoredType()
        {
            Assert.Equal("cmis:folder", Create("inv:box", "cmis:folder").baseId);
        }

        [Fact]
        public void UpdateTypeChangesTheDisplayName()
        {
            cmisTypeDefinitionType t = Create("inv:a", "cmis:document");
            t.displayName = "Invoice";
            // The edited definition goes back by ref under the same ID.
            _client.updateType("repo1", ref t, null);
            Assert.Equal("Invoice", _client.getTypeDefinition("repo1", "inv:a", null).displayName);
        }

        [Fact]
        public void DeleteTypeRemovesIt()
        {
            Create("inv:a", "cmis:document");
            // The extension argument is by ref, so it needs a variable rather than a null literal.
            cmisExtensionType ext = null;
            // After deletion, reading the type faults.
            _client.deleteType("repo1", "inv:a", ref ext);
            Assert.ThrowsAny<FaultException>(() => _client.getTypeDefinition("repo1", "inv:a", null));
        }

        [Fact]
        public void DeleteTypeRefusesATypeWithSubtypes()
        {
            Create("inv:a", "cmis:document");
            Create("inv:a1", "inv:a");
            cmisExtensionType ext = null;
            // inv:a still has the subtype inv:a1, so deletion is refused with a fault.
            FaultException f = Assert.ThrowsAny<FaultException>(() => _client.deleteType("repo1", "inv:a", ref ext));
            Assert.Contains("has subtypes", f.Message);
        }

        [Fact]
        public void UnknownRepositoryIsAFault()
        {
            // Any call naming a repository other than "repo1" faults.
            Assert.ThrowsAny<FaultException>(() => _client.getRepositoryInfo("nope", null));
        }
    }
}
