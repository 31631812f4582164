/*
 * Drives the SDK services through factories made by APIFactory.CreateFactoryFactory against a
 * local server started for each test with database DEMO. Open builds the connection for a named
 * user with the password secret. File wraps text in a temporary file as BinaryData for uploads,
 * and Text reads it back. Most tests create data through one service and read it back, sometimes
 * as a second user or through a caching service. Where the expected state is derived rather than
 * written out, the tests ask the matching finite state machine for it, so they follow its table
 * instead of fixed names.
 */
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
        // Started as the program starts it (database DEMO, user admin, single sign-on as admin).
        private readonly StandInServer server = StandInServer.Demo(Path.GetTempPath(), 0);

        public void Dispose()
        {
            server.Dispose();
        }

        private IServiceFactory Open(string user)
        {
            // Every test opens its factory this way except the single sign-on test, which builds
            // the connection from a ticket and passes true as the last flag.
            return APIFactory.CreateFactoryFactory(new ConnectionInformations(server.Url, "DEMO", user, "secret", null, false, "EN", false), 10000, false);
        }

        private static BinaryData File(string name, string text)
        {
            // The name argument only sets OriginalFileName; the content sits in a fresh temporary
            // file that SetFromFile reads.
            string path = Path.GetTempFileName();
            System.IO.File.WriteAllText(path, text);
            BinaryData data = new BinaryData { OriginalFileName = name };
            data.SetFromFile(path, true);
            return data;
        }

        private static string Text(BinaryData data)
        {
            // Disposing the reader also closes the stream returned by GetReadingStream.
            using (StreamReader reader = new StreamReader(data.GetReadingStream()))
                return reader.ReadToEnd();
        }

        [Fact]
        public void SsoTicket_OpensASession_AndIsRenewedWhenTheServerEndsIt()
        {
            // The ticket is requested from the server's ticket-creation address for DEMO in EN;
            // its user and value then take the place of user name and password.
            Ticket ticket = SSOTools.GetTicketInformation(server.Url + "idx/DEMO/EN/api/url/ticket/create.dcw");
            Assert.True(SSOTools.IsAConnectionUsingSSO(server.Url));
            IServiceFactory factory = APIFactory.CreateFactoryFactory(new ConnectionInformations(server.Url, "DEMO", ticket.user, ticket.value, null, false, "EN", false), 10000, true);

            // Logout ends the session on the server, so the next call can only succeed if the
            // factory gets a new ticket and logs in again.
            factory.GetService<IServerService>().Logout();
            MUserInfo user = factory.GetService<IUserService>().LoadCurrentUser();

            Assert.Equal("admin", user.Code.Code);
            // The session's password now differs from the first ticket's value, which shows that a
            // new ticket was fetched.
            Assert.NotEqual(ticket.value, factory.Session.getPasswordRSA());
        }

        [Fact]
        public void Documents_AreCreatedAndReservedOnce()
        {
            IDCObjectService documents = Open("admin").GetService<IDCObjectService>();
            MCode folder = documents.Create(new MDCObjectPosition { Reference = new MCode("root"), Position = "IN" }, new MDCObjectCreateData());

            documents.Reserve(folder);

            // After one Reserve the short info shows Reserved, and a second Reserve of the same
            // object is refused with UserException.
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
            // The expected state comes from AuthorityListFSM with the desactivate event from
            // Active, and the entries given to Create must come back from Load.
            lists.Desactivate(code);
            MAuthorityListInfo info = lists.Load(code);

            Assert.Equal("COUNTRIES", code.Code);
            Assert.Equal("FR", info.Entries.Single().Code.Code);
            Assert.Equal(new AuthorityListFSM().GetNextState("Active", "desactivate"), info.State.Value);
        }

        private static MIndexModelCreateData IndexModel(string code, string field)
        {
            MIndexModelFieldGroupInfo group = new MIndexModelFieldGroupInfo { Code = new MCode("G") };
            group.Fields.Add(new MIndexModelFieldInfo { Code = new MCode(field) });
            MIndexModelCreateData model = new MIndexModelCreateData { Code = new MCode(code) };
            model.Groups.Add(group);
            return model;
        }

        [Fact]
        public void CachedIndexModels_CreatedAfterASearch_AreFoundByTheirFields()
        {
            // The presentation service wraps the plain index model service. Search fills its
            // cache, so a model created afterwards is only found if Create updates that cache.
            var models = new TorroVan.Services.Cache.PresentationIndexModelService(Open("admin").GetService<IIndexModelService>());
            models.Create(IndexModel("INVOICE", "AMOUNT"));
            models.Search();

            models.Create(IndexModel("ORDER", "ORDERNO"));

            Assert.Equal("ORDER", models.GetIndexModelDefiningField(new MCode("ORDERNO")).Code.Code);
        }

        [Fact]
        public void CachedIndexModels_DeletedAfterASearch_AreNoLongerListed()
        {
            var models = new TorroVan.Services.Cache.PresentationIndexModelService(Open("admin").GetService<IIndexModelService>());
            MCode invoice = models.Create(IndexModel("INVOICE", "AMOUNT"));
            models.Create(IndexModel("ORDER", "ORDERNO"));
            models.Search();

            // Deleting after a Search must also drop the model from the list that the next Search
            // returns.
            models.Delete(invoice);

            Assert.Equal(new[] { "ORDER" }, models.Search().Select(m => m.Code.Code));
        }

        [Fact]
        public void CachedImportJob_DeactivatedAfterALoad_LoadsAsInactive()
        {
            var jobs = new TorroVan.Services.Cache.PresentationImportService(Open("admin").GetService<IImportService>());
            MCode job = jobs.Create(new MImportJobCreateData());
            // Load caches the job, so the later Load only shows Inactive if Desactivate refreshes
            // the cached copy.
            jobs.Load(job);

            jobs.Desactivate(job);

            Assert.Equal("Inactive", jobs.Load(job).State.Value);
        }

        [Fact]
        public void Users_CreatedByTheAdministrator_CanLogIn()
        {
            // The new user gets no password here, yet Open logs in with the shared password
            // secret, and the test expects the server to accept it for this user.
            Open("admin").GetService<IUserService>().Create(new MUserCreateData { Code = new MCode("bob"), Email = "bob@example.org" });

            MUserInfo bob = Open("bob").GetService<IUserService>().LoadCurrentUser();

            Assert.Equal("bob@example.org", bob.Data.Email);
        }

        [Fact]
        public void Databases_AreRegisteredAndListed()
        {
            IDatabaseService databases = Open("admin").GetService<IDatabaseService>();

            MCode archive = databases.Register(new MDatabaseCreateData { Code = new MCode("ARCHIVE"), Dialect = "h2" });

            // The newly registered database is listed after DEMO.
            Assert.Equal(new[] { "DEMO", "ARCHIVE" }, databases.Search(new MDatabaseSearchCriteria()).Select(d => d.Code.Code).ToArray());
            // A null current state with the register event gives the state that a freshly
            // registered database must be in.
            Assert.Equal(new DatabaseFSM().GetNextState(null, "register"), databases.Load(archive).State.Value);
        }

        [Fact]
        public void LegacyImportBatch_TakesDocumentsUntilCommitted()
        {
            IImportBatchService batches = Open("admin").GetService<IImportBatchService>();
            // The legacy batch is built in three steps: StartCreate, AddDocument for each file,
            // then CommitCreate.
            MCode batch = batches.StartCreate(new MImportBatchCreateData { Path = "inbox/" });

            batches.AddDocument(batch, new MImportBatchDocumentCreateData { Filename = "a.pdf", Binary = File("a.pdf", "%PDF") });
            batches.CommitCreate(batch);

            MImportBatchFullInfo info = batches.Load(batch);
            Assert.Equal("inbox/", info.Path);
            Assert.Equal(ImportBatchFSM.STATE_WAITING, info.State.Value);
            // Once committed and Waiting, the batch refuses further documents with UserException.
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
            // The group grants read and denies delete on objects of type INVOICE only; no rule
            // covers any other type.
            group.SecurityRules.Add(new MSecurityRule { ResourceSelection = MSecurityRule.RESOURCESELECTION_OBJECT_TYPE_RESOURCES, Resource = MSecurityRule.RESOURCE_OBJECTS, ObjectType = new MCode("INVOICE"), ReadPermission = new MPermission { Value = MPermission.VALUE_GRANT }, DeletePermission = new MPermission { Value = MPermission.VALUE_DENY } });
            admin.GetService<IUserGroupService>().Create(group);
            MUserCreateData bob = new MUserCreateData { Code = new MCode("bob") };
            bob.UserGroups.Add(new MCode("clerks"));
            admin.GetService<IUserService>().Create(bob);

            // The security service is opened as the new group member, so its answers come from the
            // group's rules.
            ISecurityService security = Open("bob").GetService<ISecurityService>();

            Assert.True(security.HasPermission(BaseRight.READ, BaseResource.OBJECTS, new MCode("INVOICE")));
            // With no rule for CONTRACT, HasPermission answers false rather than throwing.
            Assert.False(security.HasPermission(BaseRight.READ, BaseResource.OBJECTS, new MCode("CONTRACT")));
            // CheckPermission turns the denied delete into BadAPIUsageServiceException instead of
            // returning false.
            Assert.Throws<BadAPIUsageServiceException>(() => security.CheckPermission(BaseRight.DELETE, BaseResource.OBJECTS, new MCode("INVOICE")));
        }

        [Fact]
        public void DigitalSignature_IsStoredAndLoadedOverRest()
        {
            IDigitalSignatureService signatures = Open("admin").GetService<IDigitalSignatureService>();

            // The certificate is uploaded as a file together with its password; Load and Count
            // then read the stored signature back.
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

            // Deactivation keeps the uploaded file, which Download still returns in full.
            Assert.Equal("weights", Text(nodes.Download(node)));
            Assert.Equal("Inactive", nodes.Load(node).State.Value);
            // The deactivated node is still counted by the search.
            Assert.Equal(1, nodes.Count(new MAIProcessingSearchCriteria()).Value);
        }

        private static MCode NewDocument(IDCObjectService documents, MCode parent, string type)
        {
            // Creates an object of the given type under parent, with nothing else set.
            return documents.Create(new MDCObjectPosition { Reference = parent, Position = "IN" },
                new MDCObjectCreateData { Properties = new MDCObjectBaseProperties { ObjectType = new MCode(type) } });
        }

        [Fact]
        public void DocumentSearch_GivesTheObjectsThatMeetItsFilter()
        {
            IDCObjectService documents = Open("admin").GetService<IDCObjectService>();
            MCode folder = NewDocument(documents, new MCode("root"), "FOLDER");
            MCode invoice = NewDocument(documents, folder, "INVOICE");
            NewDocument(documents, folder, "CONTRACT");
            NewDocument(documents, new MCode("root"), "INVOICE");
            // AND keeps only objects that meet both filters. The folder holds an invoice and a
            // contract, and root holds another invoice. The parent filter keeps the folder's two
            // objects, the type filter keeps the two invoices, and only the invoice inside the
            // folder meets both.
            MDCObjectSearchFilterGroup filter = new MDCObjectSearchFilterGroup { Operator = MDCObjectSearchFilterGroup.OPERATOR_AND };
            filter.Filters.Add(new MDCObjectSearchFilterOnParent { Parent = folder });
            MDCObjectSearchFilterOnField type = new MDCObjectSearchFilterOnField { Field = new MCode("objectType"), Operator = MDCObjectSearchFilterOnField.OPERATOR_EQUALS };
            type.Values.Add("INVOICE");
            filter.Filters.Add(type);

            MDCObjectSearchResultsShortInfo found = documents.SearchShortInfo(new MDCObjectUnifiedSearchCriteria { Filter = filter });

            Assert.Equal(1, found.Size);
            Assert.Equal(invoice.Code, found.Results.Single().Code.Code);
        }

        [Fact]
        public void DocumentVersion_KeepsItsFile_AndNotesAreListed()
        {
            IDCObjectService documents = Open("admin").GetService<IDCObjectService>();
            MCode document = NewDocument(documents, new MCode("root"), "INVOICE");
            MDCObjectVersionCreateData data = new MDCObjectVersionCreateData { Data = new MBinaryContentCreateData { BaseInfo = new MBinaryContentBaseInfo { OriginalFileName = "scan.txt" } } };
            data.Data.DataAsRawBinary = File("scan.txt", "first page");

            // AddVersion returns the version code that the note is then attached to; Load later
            // shows it as RootVersion, since it is the document's first version.
            MCode version = documents.AddVersion(document, data);
            documents.AddTextualNote(document, new MDCObjectTextualNoteCreateData { Version = version, Text = "checked" });

            MDCObjectFullVersionInfo download = documents.DownloadVersion(document, version);
            Assert.Equal("first page", Text(download.Binary));
            // The file name travels in BinaryInfo.BaseInfo, separate from the binary content.
            Assert.Equal("scan.txt", download.BinaryInfo.BaseInfo.OriginalFileName);
            MDCObjectInfo info = documents.Load(document);
            Assert.Equal(version.Code, info.RootVersion.Code.Code);
            Assert.Equal("checked", info.Notes.Single().Text);
        }

        [Fact]
        public void StandardImportBatch_TakesNoDocumentAfterCommit()
        {
            IStandardImportBatchService batches = Open("admin").GetService<IStandardImportBatchService>();
            MCode batch = batches.StartCreateBatch(new MSIBatchCreateData { Label = "Invoices" });
            // A second batch is started but never committed, so the count below can only match the
            // renamed first batch.
            batches.StartCreateBatch(new MSIBatchCreateData { Label = "Contracts" });
            MCode unit = batches.AddUnit(batch, new MSIUnitCreateData { Label = "Unit 1" });

            batches.UpdateBatch(batch, new MSIBatchUpdateData { Label = "Invoices May" });
            batches.CommitBatch(batch);

            Assert.Equal("Committed", batches.LoadBatchInfo(batch).State.Value);
            // The lower-case fragment may matches the label Invoices May, so the label search
            // ignores letter case.
            Assert.Equal(1, batches.CountBatch(new MSIBatchSearchCriteria { LabelContaining = "may" }).Value);
            // Adding to a committed batch is refused with HTTP status 409, and committing it a
            // second time is refused as well.
            TorroVanRestApiException refused = Assert.Throws<TorroVanRestApiException>(() => batches.AddDocument(batch, unit, new MSIDocumentCreateData { Label = "late.pdf" }));
            Assert.Equal(409, refused.ResponseCode);
            Assert.Throws<TorroVanRestApiException>(() => batches.CommitBatch(batch));
        }

        [Fact]
        public void WorkflowGraphs_AreFoundByType_AndStartOnlyWhileActive()
        {
            IServiceFactory factory = Open("admin");
            IWorkflowService workflows = factory.GetService<IWorkflowService>();
            IWorkflowExecutionService executions = factory.GetService<IWorkflowExecutionService>();
            MWFGraphCreateData review = new MWFGraphCreateData { Code = new MCode("REVIEW"), UniqueForObject = "A" };
            review.ObjectTypes.Add(new MCode("INVOICE"));
            workflows.CreateGraph(review);
            // SIGN has no object type, so a search by INVOICE must find only REVIEW.
            workflows.CreateGraph(new MWFGraphCreateData { Code = new MCode("SIGN"), UniqueForObject = "A" });
            MCode document = NewDocument(factory.GetService<IDCObjectService>(), new MCode("root"), "INVOICE");

            IList<MWFGraphInfo> found = workflows.SearchGraph(new MWFGraphSearchCriteria { ObjectType = new MCode("INVOICE") });
            // The search result was taken before deactivation. Starting an execution on the
            // deactivated graph is refused with UserException until Reactivate.
            workflows.Desactivate(new MCode("REVIEW"));

            Assert.Equal("REVIEW", found.Single().Code.Code);
            Assert.Throws<UserException>(() => executions.StartExecutionForObject(new MCode("REVIEW"), document));
            workflows.Reactivate(new MCode("REVIEW"));
            MCode execution = executions.StartExecutionForObject(new MCode("REVIEW"), document);
            // The execution records the document it was started for.
            Assert.Equal(document.Code, executions.LoadExecution(execution).ObjectId.Code);
        }

        [Fact]
        public void Task_IsAcceptedAdvancedAndFinishedInTurn()
        {
            ITaskService tasks = Open("admin").GetService<ITaskService>();
            MCode task = tasks.Create(new MTaskCreateData { Type = new MCode("CHECK"), Object = new MCode("DOC1") });

            // Finish before Accept is refused, so the task must be accepted first.
            Assert.Throws<UserException>(() => tasks.Finish(task, new MTaskMoveData()));
            tasks.Accept(task, new MTaskData());
            tasks.Progress(task, new MTaskData { Complete = MTaskData.COMPLETE_PERCENT_75 });
            // Info is loaded before Finish, so it still shows InProgress and the 75 percent set by
            // Progress.
            MTaskInfo info = tasks.Load(task);
            tasks.Finish(task, new MTaskMoveData());

            Assert.Equal("InProgress", info.State.Value);
            Assert.Equal(75, info.Complete);
            Assert.Equal("Finished", tasks.Load(task).State.Value);
        }

        [Fact]
        public void DeactivatedUser_CannotLogIn()
        {
            IUserService users = Open("admin").GetService<IUserService>();
            users.Create(new MUserCreateData { Code = new MCode("bob") });

            users.Desactivate(new MCode("bob"));

            Assert.Equal("Inactive", users.Load(new MCode("bob")).State.Value);
            // Open itself throws for a deactivated user, which shows the factory logs in when it
            // is created; the message names the deactivation.
            Assert.Contains("deactivated", Assert.Throws<UserException>(() => Open("bob")).Message);
        }

        [Fact]
        public void LifeCycles_AnswerOffline()
        {
            // The state machine answers without any server. Creating with commitCreate gives
            // Waiting, and Waiting offers startImport. Imported has no retry event, which
            // IsEventAvailable reports as false and GetNextState refuses with FSMException.
            ImportBatchFSM batch = new ImportBatchFSM();

            Assert.Equal("Waiting", batch.GetNextState("Creating", "commitCreate"));
            Assert.Contains("startImport", batch.GetAvailableEvents("Waiting"));
            Assert.False(batch.IsEventAvailable("Imported", "retry"));
            Assert.Throws<FSMException>(() => batch.GetNextState("Imported", "retry"));
        }

        [Fact]
        public void CachedAuthorityList_ShowsItsUpdate()
        {
            // GetCacheService gives a caching service; Load fills the cache, so the final Load
            // shows FR then DE only if Update refreshes it.
            IAuthorityListService lists = Open("admin").GetCacheService<IAuthorityListService>();
            MAuthorityListCreateData data = new MAuthorityListCreateData { Code = new MCode("COUNTRIES") };
            data.Entries.Add(new MAuthorityListEntryData { Code = new MCode("FR") });
            MCode code = lists.Create(data);
            lists.Load(code);
            MAuthorityListData update = new MAuthorityListData();
            update.Entries.Add(new MAuthorityListEntryData { Code = new MCode("FR") });
            update.Entries.Add(new MAuthorityListEntryData { Code = new MCode("DE") });

            lists.Update(code, update);

            Assert.Equal(new[] { "FR", "DE" }, lists.Load(code).Entries.Select(e => e.Code.Code).ToArray());
        }

        [Fact]
        public void CachedDocument_ShowsItsLogicalDeletion()
        {
            IDCObjectService documents = Open("admin").GetCacheService<IDCObjectService>();
            MCode folder = documents.Create(new MDCObjectPosition { Reference = new MCode("root"), Position = "IN" }, new MDCObjectCreateData());
            // The state before deletion is read first so that the expected state can be derived
            // from DCObjectFSM with the logical-delete event.
            string before = documents.LoadShortInfo(folder).State.Code;

            documents.LogicalDelete(folder);

            Assert.Equal(new DCObjectFSM().GetNextState(before, DCObjectFSM.EVENT_LOGICALDELETE), documents.LoadShortInfo(folder).State.Code);
        }
    }
}
