using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using TorroVan.FiniteStateMachines;
using TorroVan.LowLevel;
using TorroVan.Messages;
using TorroVan.Security;
using TorroVan.Services;
using TorroVan.Tools;
using TorroVan.Types;
using TorroVanServer;
using Xunit;

namespace TorroVan.Tests
{
    /// <summary>The service jobs of the SDK, each through ConnectionWeb against the stand-in server.</summary>
    public class ServiceJobsTests : IDisposable
    {
        private readonly StandInServer server = new StandInServer(Path.GetTempPath());

        public ServiceJobsTests()
        {
            server.AddDatabase("DEMO", "EN");
            server.AddUser("DEMO", "admin");
            server.Start();
        }

        public void Dispose()
        {
            server.Dispose();
        }

        private IServiceFactory Open(string user)
        {
            return APIFactory.CreateFactoryFactory(new ConnectionInformations(server.Url, "DEMO", user, "secret", null, false, "EN", false), 10000, false);
        }

        private static BinaryData File(string name, string text)
        {
            string path = Path.GetTempFileName();
            System.IO.File.WriteAllText(path, text);
            BinaryData data = new BinaryData { OriginalFileName = name };
            data.SetFromFile(path, true);
            return data;
        }

        private static string Text(BinaryData data)
        {
            using (StreamReader reader = new StreamReader(data.GetReadingStream()))
                return reader.ReadToEnd();
        }

        [Fact]
        public void SsoTicket_OpensASession_AndIsRenewedWhenTheServerEndsIt()
        {
            server.SsoUser = "admin";
            Ticket ticket = SSOTools.GetTicketInformation(server.Url + "idx/DEMO/EN/api/url/ticket/create.dcw");
            Assert.True(SSOTools.IsAConnectionUsingSSO(server.Url));
            IServiceFactory factory = APIFactory.CreateFactoryFactory(new ConnectionInformations(server.Url, "DEMO", ticket.user, ticket.value, null, false, "EN", false), 10000, true);

            factory.GetService<IServerService>().Logout();
            MUserInfo user = factory.GetService<IUserService>().LoadCurrentUser();

            Assert.Equal("admin", user.Code.Code);
            Assert.NotEqual(ticket.value, factory.Session.getPasswordRSA());
        }

        [Fact]
        public void Documents_AreCreatedAndReservedOnce()
        {
            IDCObjectService documents = Open("admin").GetService<IDCObjectService>();
            MCode folder = documents.Create(new MDCObjectPosition { Reference = new MCode("root"), Position = "IN" }, new MDCObjectCreateData());

            documents.Reserve(folder);

            Assert.Equal("Reserved", documents.LoadShortInfo(folder).State.Code);
            Assert.Throws<UserException>(() => documents.Reserve(folder));
        }

        [Fact]
        public void RepositoryModel_AuthorityListIsCreatedAndDeactivated()
        {
            IAuthorityListService lists = Open("admin").GetService<IAuthorityListService>();
            MAuthorityListCreateData data = new MAuthorityListCreateData { Code = new MCode("COUNTRIES") };
            data.Entries.Add(new MAuthorityListEntryData { Code = new MCode("FR") });

            MCode code = lists.Create(data);
            lists.Desactivate(code);
            MAuthorityListInfo info = lists.Load(code);

            Assert.Equal("COUNTRIES", code.Code);
            Assert.Equal("FR", info.Entries.Single().Code.Code);
            Assert.Equal(new AuthorityListFSM().GetNextState("Active", "desactivate"), info.State.Value);
        }

        [Fact]
        public void Users_CreatedByTheAdministrator_CanLogIn()
        {
            Open("admin").GetService<IUserService>().Create(new MUserCreateData { Code = new MCode("bob"), Email = "bob@example.org" });

            MUserInfo bob = Open("bob").GetService<IUserService>().LoadCurrentUser();

            Assert.Equal("bob@example.org", bob.Data.Email);
        }

        [Fact]
        public void Databases_AreRegisteredAndListed()
        {
            IDatabaseService databases = Open("admin").GetService<IDatabaseService>();

            MCode archive = databases.Register(new MDatabaseCreateData { Code = new MCode("ARCHIVE"), Dialect = "h2" });

            Assert.Equal(new[] { "DEMO", "ARCHIVE" }, databases.Search(new MDatabaseSearchCriteria()).Select(d => d.Code.Code).ToArray());
            Assert.Equal(new DatabaseFSM().GetNextState(null, "register"), databases.Load(archive).State.Value);
        }

        [Fact]
        public void LegacyImportBatch_TakesDocumentsUntilCommitted()
        {
            IImportBatchService batches = Open("admin").GetService<IImportBatchService>();
            MCode batch = batches.StartCreate(new MImportBatchCreateData { Path = "inbox/" });

            batches.AddDocument(batch, new MImportBatchDocumentCreateData { Filename = "a.pdf", Binary = File("a.pdf", "%PDF") });
            batches.CommitCreate(batch);

            MImportBatchFullInfo info = batches.Load(batch);
            Assert.Equal("inbox/", info.Path);
            Assert.Equal(ImportBatchFSM.STATE_WAITING, info.State.Value);
            Assert.Throws<UserException>(() => batches.AddDocument(batch, new MImportBatchDocumentCreateData { Filename = "b.pdf", Binary = File("b.pdf", "%PDF") }));
        }

        [Fact]
        public void Workflow_GraphIsCreatedAndLoaded()
        {
            IWorkflowService workflows = Open("admin").GetService<IWorkflowService>();
            MWFGraphCreateData graph = new MWFGraphCreateData { Code = new MCode("REVIEW"), UniqueForObject = "A" };
            graph.Labels.Add(new MLocalizedLabel { Language = "EN", Value = "Review" });

            workflows.CreateGraph(graph);

            Assert.Equal("Review", workflows.LoadGraph(new MCode("REVIEW")).Labels.Single().Value);
        }

        [Fact]
        public void PermissionCheck_FollowsTheRulesOfTheUsersGroups()
        {
            IServiceFactory admin = Open("admin");
            MUserGroupCreateData group = new MUserGroupCreateData { Code = new MCode("clerks") };
            group.SecurityRules.Add(new MSecurityRule { ResourceSelection = MSecurityRule.RESOURCESELECTION_OBJECT_TYPE_RESOURCES, Resource = MSecurityRule.RESOURCE_OBJECTS, ObjectType = new MCode("INVOICE"), ReadPermission = new MPermission { Value = MPermission.VALUE_GRANT }, DeletePermission = new MPermission { Value = MPermission.VALUE_DENY } });
            admin.GetService<IUserGroupService>().Create(group);
            MUserCreateData bob = new MUserCreateData { Code = new MCode("bob") };
            bob.UserGroups.Add(new MCode("clerks"));
            admin.GetService<IUserService>().Create(bob);

            ISecurityService security = Open("bob").GetService<ISecurityService>();

            Assert.True(security.HasPermission(BaseRight.READ, BaseResource.OBJECTS, new MCode("INVOICE")));
            Assert.False(security.HasPermission(BaseRight.READ, BaseResource.OBJECTS, new MCode("CONTRACT")));
            Assert.Throws<BadAPIUsageServiceException>(() => security.CheckPermission(BaseRight.DELETE, BaseResource.OBJECTS, new MCode("INVOICE")));
        }

        [Fact]
        public void DigitalSignature_IsStoredAndLoadedOverRest()
        {
            IDigitalSignatureService signatures = Open("admin").GetService<IDigitalSignatureService>();

            MCode signature = signatures.Sign(new MSignatureCreateData { Document = new MCode("DOC1"), Reason = "Approved", Certificate = File("me.p12", "cert"), CertificatePassword = "pw" });

            Assert.Equal("Approved", signatures.Load(signature).Reason);
            Assert.Equal(1, signatures.Count(new MSignatureSearchCriteria()).Value);
        }

        [Fact]
        public void AIProcessingNode_KeepsItsFileAndState()
        {
            IAIProcessingService nodes = Open("admin").GetService<IAIProcessingService>();
            MCode node = nodes.Create(new MAIProcessingXSCreateData { Code = new MCode("OCR"), BinaryData = File("model.bin", "weights") });

            nodes.Desactivate(node);

            Assert.Equal("weights", Text(nodes.Download(node)));
            Assert.Equal("Inactive", nodes.Load(node).State.Value);
            Assert.Equal(1, nodes.Count(new MAIProcessingSearchCriteria()).Value);
        }

        [Fact]
        public void LifeCycles_AnswerOffline()
        {
            ImportBatchFSM batch = new ImportBatchFSM();

            Assert.Equal("Waiting", batch.GetNextState("Creating", "commitCreate"));
            Assert.Contains("startImport", batch.GetAvailableEvents("Waiting"));
            Assert.False(batch.IsEventAvailable("Imported", "retry"));
            Assert.Throws<FSMException>(() => batch.GetNextState("Imported", "retry"));
        }
    }
}
