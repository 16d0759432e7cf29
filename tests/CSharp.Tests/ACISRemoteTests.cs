/*
 * Starts real central-site servers on free loopback ports and checks the remote-site controller
 * against them. The tests register central sites, then reopen a controller to read back what was
 * saved. They also stop servers one by one to watch the controller move to the next site, and
 * probe URLs with wrong and right credentials. Most tests call TestSite.Create first and then Init
 * on the controller before they register or query anything. Each server and controller is disposed
 * by its using block.
 */
using System;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using AcisCentralSite;
using Galtarix.ACIS.ACISInterface;
using Galtarix.ACIS.Remote;
using Xunit;

public class ACISRemoteTests
{
    /// <summary>
    /// Binding to port 0 lets the operating system pick an unused loopback port. The port is read
    /// back and the listener is stopped so that a server can bind the same port.
    /// </summary>
    static int FreePort()
    {
        var listener = new TcpListener(IPAddress.Loopback, 0);
        listener.Start();
        int port = ((IPEndPoint)listener.LocalEndpoint).Port;
        listener.Stop();
        return port;
    }

    /// <summary>
    /// Each server gets its own free port and a new random site GUID, so a test can compare the
    /// GUID reported by the service with server.SiteGuid. User and password stay null unless the
    /// test needs authentication.
    /// </summary>
    static CentralSiteServer Server(string name, string user = null, string password = null) =>
        new CentralSiteServer(FreePort(), "acis", Guid.NewGuid(), name, user, password);

    /// <summary>
    /// Registers a site under the URL with an empty user name and password. The site's GUID and
    /// name travel in the remote info, and the other two arguments are passed unchanged.
    /// </summary>
    static void Register(ACINetClientController controller, string url, string name, Guid guid) =>
        controller.SetCentralSiteInfo(url, "", "", new ACIRemoteInfo(guid, name, 1, "10.0"));

    // 003a: the central sites are loaded with the remote site's identity; the last one registered
    // is primary and the first one is current.
    [Fact]
    public void LoadsCentralSites()
    {
        TestSite.Create();
        using (var controller = new ACINetClientController())
        {
            // Init is called before any registration or query in every test here.
            controller.Init();
            Register(controller, "http://127.0.0.1:1/a/", "A", Guid.NewGuid());
            Register(controller, "http://127.0.0.1:1/b/", "B", Guid.NewGuid());
        }
        // This second controller finds the sites registered through the first one, so the
        // registrations outlast the first controller's disposal.
        using (var controller = new ACINetClientController())
        {
            controller.Init();
            Assert.Equal("Site1", controller.SiteName);
            // The order of the sites follows registration: A first, then B.
            Assert.Equal(new[] { "A", "B" }, controller.GetAciNetClients().Cast<IACINetClient>().Select(c => c.SiteName));
            Assert.Equal("http://127.0.0.1:1/b/", controller.PrimaryURL);
            Assert.Equal("A", controller.CurrentAciNetClient.SiteName);
        }
    }

    // 003b: the next site is chosen round robin; a site that stops answering is skipped.
    [Fact]
    public void FailsOverToTheSiteThatAnswers()
    {
        TestSite.Create();
        using (var first = Server("A"))
        using (var second = Server("B"))
        using (var controller = new ACINetClientController())
        {
            controller.Init();
            Register(controller, first.Url, "A", first.SiteGuid);
            Register(controller, second.Url, "B", second.SiteGuid);
            // With both servers answering, round robin moves past the current site A to B.
            Assert.Equal("B", controller.NextAciNetClient.SiteName);
            first.Dispose();
            // A no longer answers, yet the next pick still lands on B, and A is flagged as failed.
            Assert.Equal("B", controller.NextAciNetClient.SiteName);
            Assert.True(controller.GetAciNetClientByURL(first.Url).HasFailed);
            second.Dispose();
            // Once both servers are stopped no site answers, and reading the property throws.
            Assert.ThrowsAny<Exception>(() => controller.NextAciNetClient);
        }
    }

    // 003c: a central site's identity comes from its service; its URL can be changed.
    [Fact]
    public void SetsCentralSiteInfoAndUrl()
    {
        TestSite.Create();
        using (var server = Server("Central"))
        using (var controller = new ACINetClientController())
        {
            controller.Init();
            // GetCentralSiteInfo is static and asks the running service for its identity. That
            // identity must carry the GUID the server was built with.
            IACIRemoteInfo info = ACINetClientController.GetCentralSiteInfo(server.Url, "", "");
            Assert.Equal(server.SiteGuid, info.SiteGuid);
            controller.SetCentralSiteInfo(server.Url, "", "", info);
            // The URL change is keyed by the site's GUID string, and the lookup below uses the
            // same key.
            controller.SetCentralSiteURL("http://127.0.0.1:1/moved/", "", "", info.SiteGuidString);
            Assert.Equal("http://127.0.0.1:1/moved/", controller.GetAciNetClientBySiteGUID(info.SiteGuidString).URL);
        }
    }

    // 003d: probing a URL with wrong credentials gives the HTTP error; right ones validate.
    [Fact]
    public void ProbesUrlWithCredentials()
    {
        using (var server = Server("Central", "scan", "secret"))
        {
            int error = 0;
            // ValidateUrl returns the HTTP status through the ref parameter. It gives 401 for a
            // wrong password and resets the value to 0 when the credentials validate.
            Assert.False(ACINetClientController.ValidateUrl(server.Url, "scan", "wrong", ref error));
            Assert.Equal(401, error);
            Assert.True(ACINetClientController.ValidateUrl(server.Url, "scan", "secret", ref error));
            Assert.Equal(0, error);
        }
    }
}
