/*
 * Runs the client library against a freshly started server holding one database, DEMO, with
 * languages EN and FR and one user, admin, and checks login, session copies, remote service calls
 * and REST import batches end to end. Other tests drive message classes directly: reading them
 * from JSON or XML, round-tripping dates and decimals, and checking that copy constructors give
 * copies whose nested items can change without touching the source. xUnit builds a new instance
 * for each test, so every test gets its own started server, which Dispose stops afterwards.
 */
using System;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using System.Threading;
using System.Xml;
using Newtonsoft.Json;
using TorroVan.LowLevel;
using TorroVan.Messages;
using TorroVan.Security;
using TorroVan.Services;
using TorroVan.Tools;
using TorroVan.Types;
using TorroVanServer;
using Xunit;
using Batch = TorroVan.Services.API.StandardImportBatch;

namespace TorroVan.Tests
{
    public class TorroVanTests : IDisposable
    {
        /// <summary>
        /// The server is built over the temporary folder and is only started in the constructor,
        /// after its database and user are added.
        /// </summary>
        private readonly StandInServer server = new StandInServer(Path.GetTempPath());

        public TorroVanTests()
        {
            // Languages are given in this order, and RemoteCall_FillsTheResultMessage expects them
            // back as EN then FR.
            server.AddDatabase("DEMO", "EN", "FR");
            server.AddUser("DEMO", "admin");
            server.Start();
        }

        public void Dispose()
        {
            server.Dispose();
        }

        /// <summary>
        /// Login happens while the factory is built, so a user the server doesn't know makes this
        /// call throw UserException instead of returning a factory.
        /// </summary>
        private IServiceFactory Open(string user)
        {
            return APIFactory.CreateFactoryFactory(new ConnectionInformations(server.Url, "DEMO", user, "secret", null, false, "EN", false), 10000, false);
        }

        [Fact]
        public void OpenSession_LogsInAndBindsTheDatabase()
        {
            IServiceFactory factory = Open("admin");

            // IsType checks the exact connection class, so a subclass of ConnectionWeb would fail
            // here.
            Assert.True(factory.IsConnected);
            Assert.IsType<ConnectionWeb>(factory.Connection);
            Assert.Equal("DEMO", factory.Session.getDatabaseName());
        }

        [Fact]
        public void SessionCopy_KeepsTheDataLanguage_AndEqualsTheOriginal()
        {
            // Assert.Equal below goes through Equals, so it passes only if SessionInformation
            // compares by content, since the copy is a different object from the original.
            SessionInformation session = new SessionInformation(SessionInformation.NORMAL_LOGIN, null, "admin", "pw", null, "FR");
            SessionInformation copy = new SessionInformation(session);

            Assert.Equal("FR", copy.getDataLanguage());
            Assert.Equal(session, copy);
        }

        [Fact]
        public void RemoteCall_FillsTheResultMessage()
        {
            // Load runs on the server through the factory's connection and returns the result
            // message read from the reply.
            MDatabaseInfo info = Open("admin").GetService<IDatabaseService>().Load(new MCode("DEMO"));

            Assert.Equal("DEMO", info.Code.Code);
            Assert.Equal(new[] { "EN", "FR" }, new[] { info.Languages[0].Language, info.Languages[1].Language });
        }

        /// <summary>
        /// Reads one message of type T from JSON text; read errors go to a fresh ErrorBag that is
        /// never checked, so the tests judge by the fields alone.
        /// </summary>
        private static T ReadJson<T>(string json) where T : IMessage, new()
        {
            // Positioned on the object's start, as ConnectionWeb hands a result to ReadFromJSON.
            Newtonsoft.Json.JsonTextReader reader = new Newtonsoft.Json.JsonTextReader(new StringReader(json));
            reader.Read();
            T message = new T();
            message.ReadFromJSON(new DeserializationContext(reader, new ErrorBag()));
            return message;
        }

        [Fact]
        public void CodeList_IsReadFromJson()
        {
            // Property names are lower-case in the JSON, and the reader must map them onto Codes
            // and Code.
            MCodeList list = ReadJson<MCodeList>("{\"codes\":[{\"code\":\"A\"},{\"code\":\"B\"}]}");

            Assert.Equal(new[] { "A", "B" }, list.Codes.Select(c => c.Code).ToArray());
        }

        [Fact]
        public void ExternalTableListValuesEntries_Copied_ThenChanged_LeaveTheSourceAlone()
        {
            var entries = new MExternalTableListValuesEntriesData();
            entries.Entries.Add(new MExternalTableListValueEntryData { Code = new MCode("FR"), Label = "France" });

            // Only the copy's entry is changed; the source keeps its label only if the copy
            // constructor copies each entry instead of sharing it.
            new MExternalTableListValuesEntriesData(entries).Entries[0].Label = "Frankreich";

            Assert.Equal("France", entries.Entries[0].Label);
        }

        [Fact]
        public void ReportFullInfoList_Copied_ThenChanged_LeavesTheSourceAlone()
        {
            var reports = new MReportFullInfoList();
            reports.ReportList.Add(new MReportFullInfo { FileName = "a.pdf" });

            // Same check as for list values: the copied list must hold its own report items.
            new MReportFullInfoList(reports).ReportList[0].FileName = "b.pdf";

            Assert.Equal("a.pdf", reports.ReportList[0].FileName);
        }

        [Fact]
        public void IndexCard_Copied_ThenAGroupChanged_LeavesTheSourceAlone()
        {
            var card = new MLTAIndexCard();
            card.Groups.Add(new MLTAIndexGroup { Code = new MCode("G1") });

            // Assigning a new code to the copy's group must not reach the source group, so groups
            // have to be copied, not shared.
            new MLTAIndexCard(card).Groups[0].Code = new MCode("G2");

            Assert.Equal("G1", card.Groups[0].Code.Code);
        }

        [Fact]
        public void Login_OfAnUnknownUser_IsAUserError()
        {
            // Only part of the message is checked, so the server may word the rest of it freely.
            UserException e = Assert.Throws<UserException>(() => Open("nobody"));
            Assert.Contains("Unknown user", e.Message);
        }

        [Fact]
        public void DatabaseConnection_IsReadFromJson()
        {
            MDatabaseConnection connection = ReadJson<MDatabaseConnection>("{\"driver\":\"h2\",\"url\":\"jdbc:h2:demo\"}");

            Assert.Equal("h2", connection.Driver);
            Assert.Equal("jdbc:h2:demo", connection.Url);
        }

        [Fact]
        public void Call_TheServerCannotServe_IsASystemError()
        {
            IServiceFactory factory = Open("admin");

            // The class is named in full because System.SystemException is also in scope through
            // using System; the call names a service and method the server doesn't serve, with
            // empty argument lists.
            Assert.Throws<TorroVan.LowLevel.SystemException>(() => factory.Connection.CallNone(false, "Space", "purge", new string[0], new Type[0], new IMessage[0]));
        }

        [Fact]
        public void IndexGroup_SetValuesForField_ReplacesAllOldValues()
        {
            MIndexGroup group = new MIndexGroup();
            group.SetValuesForField("F", "a", "b", "c");
            // The second call must replace the three earlier values of F, not add to them:
            // afterwards F holds only x.
            group.SetValuesForField("F", "x");

            Assert.Equal(new[] { "x" }, group.GetValuesForField("F").ToArray());
        }

        [Fact]
        public void StandardImportBatch_StagesADocumentFileOverRest()
        {
            Connection connection = Open("admin").Connection;
            // Each step needs the codes returned by the ones before it: the batch code for the
            // unit, both for the document, and all three for the upload and download.
            MCode batch = Batch.StartCreateBatch(new MSIBatchCreateData { Label = "Invoices" }, connection);
            MCode unit = Batch.AddUnit(batch, new MSIUnitCreateData { Label = "Unit 1" }, connection);
            MCode document = Batch.AddDocument(batch, unit, new MSIDocumentCreateData { Label = "Doc", FileName = "doc.txt" }, connection);
            // The upload reads its bytes from a temporary file holding one line of text, which the
            // download must return unchanged.
            string path = Path.GetTempFileName();
            File.WriteAllText(path, "scanned page");
            BinaryData upload = new BinaryData { OriginalFileName = "doc.txt" };
            upload.SetFromFile(path, true);

            Batch.UploadDocument(batch, unit, document, upload, connection);
            BinaryData download = Batch.DownloadDocument(batch, unit, document, connection);
            MSIBatchInfo info = Batch.LoadBatchInfo(batch, connection);

            // Besides the content, the file name must survive the round trip, and LoadBatchInfo
            // must report the same code that StartCreateBatch returned.
            using (StreamReader reader = new StreamReader(download.GetReadingStream()))
                Assert.Equal("scanned page", reader.ReadToEnd());
            Assert.Equal("doc.txt", download.OriginalFileName);
            Assert.Equal(batch, info.Id);
            Assert.Equal("Invoices", info.Label);
        }

        [Fact]
        public void WorkflowForm_SetValuesForField_KeepsOtherGroups()
        {
            MWFForm form = new MWFForm();
            form.SetValueForField("G", 0, "F", 0, "first");
            // Writing index 1 of group G must leave index 0, set just before, in place.
            form.SetValuesForField("G", 1, "F", "second");

            Assert.Equal(new[] { "first" }, form.GetValuesForField("G", 0, "F").ToArray());
            Assert.Equal(new[] { "second" }, form.GetValuesForField("G", 1, "F").ToArray());
        }

        [Fact]
        public void RestCall_OnAMissingItem_ThrowsTheServerError()
        {
            Connection connection = Open("admin").Connection;

            // A REST call for an item that doesn't exist surfaces as TorroVanRestApiException
            // carrying the HTTP status and the server's error body.
            TorroVanRestApiException e = Assert.Throws<TorroVanRestApiException>(() => Batch.LoadBatchInfo(new MCode("nope/1"), connection));
            Assert.Equal(404, e.ResponseCode);
            Assert.Equal("notfound", e.ServerError.Nature);
        }

        [Fact]
        public void AclRoleUserFilter_Simplified_KeepsItsChildFilters()
        {
            MDCObjectSearchFilterOnAclRoleUser filter = new MDCObjectSearchFilterOnAclRoleUser();
            filter.Filters.Add(new MDCObjectSearchFilterOnField { Field = new MCode("F"), Operator = MDCObjectSearchFilterOnField.OPERATOR_IS_SPECIFIED });
            filter.Filters.Add(new MDCObjectSearchFilterOnField { Field = new MCode("G") });

            // Of the two child filters only F has an operator; the simplified group is expected to
            // keep F alone and drop G, whose operator is unset.
            MDCObjectSearchFilterGroup simplified = (MDCObjectSearchFilterGroup)filter.computeSimplifiedCopy();

            Assert.Equal("F", ((MDCObjectSearchFilterOnField)simplified.Filters.Single()).Field.Code);
        }

        [Fact]
        public void PathParameters_AreEncodedAndDecodedBack()
        {
            // The expected form pins how the codec escapes a slash, an underscore and a non-ASCII
            // letter under UTF-8, and decoding it must give the input back unchanged.
            string encoded = TorroVanPathParameterCodec.EncodePathParameter("a/b_é", Encoding.UTF8);

            Assert.Equal("a_2Fb___C3_A9", encoded);
            Assert.Equal("a/b_é", TorroVanPathParameterCodec.DecodePathParameter(encoded, Encoding.UTF8));
        }

        [Fact]
        public void IndexCard_SetValuesForField_KeepsOtherGroups()
        {
            MIndexCard card = new MIndexCard();
            card.SetValueForField("G", 0, "F", 0, "first");
            // Same check as for workflow forms: filling index 1 of G keeps index 0.
            card.SetValuesForField("G", 1, "F", "second");

            Assert.Equal(new[] { "first" }, card.GetValuesForField("G", 0, "F").ToArray());
            Assert.Equal(new[] { "second" }, card.GetValuesForField("G", 1, "F").ToArray());
        }

        [Fact]
        public void QueryParameters_AreUrlEncodedJson()
        {
            string value = new TorroVanMessageSerializer().SerializeUrlParameter(new MSIBatchSearchCriteria { LabelContaining = "a b", State = new MState("Creating") }, true, Encoding.UTF8);

            // The parameter arrives URL-encoded with '+' for spaces; undoing both must leave JSON
            // with camel-case keys and the state written as its plain code.
            Assert.Equal("{\"labelContaining\":\"a b\",\"state\":\"Creating\"}", Uri.UnescapeDataString(value.Replace("+", " ")));
        }

        [Fact]
        public void SecurityRuleOnObjectLogs_NamesAKnownResource()
        {
            // Assert.Same needs the lookup to return the shared static resource, not a new object
            // equal to it.
            Assert.Same(BaseResource.LOGS_ON_OBJECTS, BaseResource.GetFromCode(MSecurityRule.RESOURCE_LOGS_ON_OBJECTS));
        }

        [Fact]
        public void UpdatableTranslations_AreTheLastTranslationsOnly()
        {
            MDCObjectTypeVersionOptions options = new MDCObjectTypeVersionOptions { LanguageMode = MDCObjectTypeVersionOptions.LANGUAGEMODE_MULTIPLE, TranslationEvolution = MDCObjectTypeVersionOptions.TRANSLATIONEVOLUTION_LINE };
            MDCObjectVersionInfo root = new MDCObjectVersionInfo { VersionType = MDCObjectVersionData.VERSIONTYPE_ROOT };
            MDCObjectVersionInfo major = new MDCObjectVersionInfo { VersionType = MDCObjectVersionData.VERSIONTYPE_MAJOR };
            root.Versions.Add(major);

            // With only a major version under the root there is no translation yet, so nothing is
            // updatable.
            Assert.False(VersionTools.AreUpdatableTranslations(options, root));

            MDCObjectVersionInfo translation = new MDCObjectVersionInfo { VersionType = MDCObjectVersionData.VERSIONTYPE_TRANSLATION };
            major.Versions.Add(translation);
            // Once a translation hangs under the major version it becomes the single updatable
            // translation.
            Assert.Same(translation, VersionTools.GetUpdatableTranslations(options, root).Single());
        }

        [Fact]
        public void JsonDate_WrittenDateOnly_IsReadBack()
        {
            // Both dates fall at midnight, so writing them without a time part loses nothing and
            // they must compare equal after reading.
            MDelegationData delegation = new MDelegationData { StartDate = new DateTime(2024, 1, 15), EndDate = new DateTime(2024, 2, 1) };
            StringWriter json = new StringWriter();
            delegation.WriteToJSON(new SerializationContext(new JsonTextWriter(json)), typeof(MDelegationData));
            JsonTextReader reader = new JsonTextReader(new StringReader(json.ToString()));
            reader.Read();
            reader.Read();
            MDelegationData read = new MDelegationData();

            read.ReadFromJSON(new DeserializationContext(reader, new ErrorBag()));

            Assert.Equal(delegation.StartDate, read.StartDate);
            Assert.Equal(delegation.EndDate, read.EndDate);
        }

        /// <summary>
        /// Writes the message as an element named m, moves the reader onto that element with
        /// MoveToContent and reads it into a new T; errors go to an unchecked ErrorBag.
        /// </summary>
        private static T XmlRoundTrip<T>(T message) where T : IMessage, new()
        {
            StringWriter text = new StringWriter();
            message.WriteToXML(new SerializationContext(new XmlTextWriter(text)), "m", typeof(T));
            XmlTextReader reader = new XmlTextReader(new StringReader(text.ToString()));
            reader.MoveToContent();
            T read = new T();
            read.ReadFromXML(new DeserializationContext(reader, new ErrorBag()));
            return read;
        }

        [Fact]
        public void XmlDecimal_WrittenUnderACommaCulture_IsReadBack()
        {
            // French formatting uses a comma as decimal separator, so 1.5 only survives if writing
            // and reading ignore the thread culture; the old culture is restored in finally so
            // later code on this thread keeps it.
            CultureInfo culture = Thread.CurrentThread.CurrentCulture;
            Thread.CurrentThread.CurrentCulture = new CultureInfo("fr-FR");
            try
            {
                Assert.Equal(1.5m, XmlRoundTrip(new MWeightedTheme { Weight = 1.5m }).Weight);
            }
            finally
            {
                Thread.CurrentThread.CurrentCulture = culture;
            }
        }

        [Fact]
        public void XmlDate_WrittenDateOnly_IsReadBack()
        {
            // Midnight dates again, so the XML round trip must also give them back exactly.
            MDelegationData delegation = new MDelegationData { StartDate = new DateTime(2024, 1, 15), EndDate = new DateTime(2024, 2, 1) };

            MDelegationData read = XmlRoundTrip(delegation);

            Assert.Equal(delegation.StartDate, read.StartDate);
            Assert.Equal(delegation.EndDate, read.EndDate);
        }

        [Fact]
        public void XmlOptionalDate_IsWrittenDateOnly()
        {
            StringWriter text = new StringWriter();
            new MDelegationSearchCriteria { StartDate = new DateTime(2024, 1, 15) }.WriteToXML(new SerializationContext(new XmlTextWriter(text)), "m", typeof(MDelegationSearchCriteria));

            // Only the date part is expected inside the element, with no time of day.
            Assert.Contains("<startDate>2024-01-15</startDate>", text.ToString());
        }
    }
}
