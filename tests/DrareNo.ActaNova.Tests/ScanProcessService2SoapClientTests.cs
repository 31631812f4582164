/*
 * Calls the generated SOAP client against a service host that runs in the test process. xUnit
 * makes a new class instance per test, so each test gets a fresh host, user and stored incomings.
 * Each test calls one client operation and checks the reply and the host's stored state. Dispose
 * closes the client first, then the host.
 */
using System;
using System.ServiceModel;
using DrareNo.ActaNova.ActaNova2;
using ScanProcessService;
using Xunit;

namespace DrareNo.ActaNova.Tests
{
    public class ScanProcessService2SoapClientTests : IDisposable
    {
        private readonly ScanProcessHost _host = new ScanProcessHost();
        private readonly ScanProcessService2SoapClient _client;
        /// <summary>
        /// The user header sent with every call; it names the user registered in the constructor.
        /// </summary>
        private readonly UserSoapHeader _anna = new UserSoapHeader { UserName = "anna" };
        private readonly DomainObjectProxy _mailroom = new DomainObjectProxy { ID = "mailroom" };

        public ScanProcessService2SoapClientTests()
        {
            // Registers the user as a member of two groups, in this order.
            _host.AddUser("anna", "mailroom", "legal");
            _client = new ScanProcessService2SoapClient(new BasicHttpBinding(), new EndpointAddress(_host.Uri));
        }

        public void Dispose()
        {
            // `Abort` tears the channel down without the exchange `Close` would attempt, so it
            // also works after a test left the channel faulted.
            _client.Abort();
            _host.Dispose();
        }

        private static Incoming2 Scan(string subject)
        {
            // Every scan carries the same three-byte content, which the content check below
            // compares against.
            return new Incoming2 { Subject = subject, IncomingType = IncomingTypeType.CitizenConcern, FileName = subject + ".pdf", Content = new byte[] { 1, 2, 3 } };
        }

        [Fact]
        public void RegisterIncomingsFromScanStoresTheBatch()
        {
            _client.RegisterIncomingsFromScan(_anna, new[] { Scan("a"), Scan("b") }, _mailroom);
            // Stored incomings are keyed by group ID, in the order they were sent.
            Assert.Equal(2, _host.Incomings["mailroom"].Count);
            Assert.Equal(IncomingTypeType.CitizenConcern, _host.Incomings["mailroom"][1].IncomingType);
        }

        [Fact]
        public void RegisterIncomingFromScanReturnsAnId()
        {
            // The host numbers incomings from 1, and each test's host starts fresh.
            Assert.Equal("incoming-1", _client.RegisterIncomingFromScan(_anna, Scan("a"), _mailroom));
            Assert.Equal(new byte[] { 1, 2, 3 }, _host.Incomings["mailroom"][0].Content);
        }

        [Fact]
        public void GetGroupsForRequestingUserListsTheUsersGroups()
        {
            DomainObjectProxy[] groups = _client.GetGroupsForRequestingUser(_anna);
            // Groups come back in the order they were registered.
            Assert.Equal(new[] { "mailroom", "legal" }, Array.ConvertAll(groups, g => g.ID));
        }

        [Fact]
        public void UsesWindowsAuthenticationIsAnswered()
        {
            Assert.False(_client.UsesWindowsAuthentication());
        }

        [Fact]
        public void ExistsUserForRequestKnowsTheUser()
        {
            Assert.True(_client.ExistsUserForRequest(_anna));
            Assert.False(_client.ExistsUserForRequest(new UserSoapHeader { UserName = "bob" }));
        }

        [Fact]
        public void RegisteringIntoAForeignGroupIsRefused()
        {
            // The user is not in "board", so the call faults and nothing is stored under that
            // group.
            FaultException f = Assert.ThrowsAny<FaultException>(() => _client.RegisterIncomingFromScan(_anna, Scan("a"), new DomainObjectProxy { ID = "board" }));
            Assert.Contains("no member", f.Message);
            Assert.False(_host.Incomings.ContainsKey("board"));
        }
    }
}
