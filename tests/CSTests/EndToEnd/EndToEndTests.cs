/*
 * Starts the bridge trader server process on two free loopback ports, one for HTTP and one for
 * remoting, waits for its ready line, then signs in through the trader service as a customer and
 * checks that EURUSD is among the company symbols. The process is killed in the finally block
 * whether or not the assertions pass.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using EvtaTro.Tools.Common.Services.EvtaTroTrader;
using Xunit;

namespace CSTests.EndToEnd
{
    /// <summary>010's own login path (EvtaTroTraderService(appPrefix, user, password)) against the server stand-in, run on free 127.0.0.1 ports.</summary>
    public class EndToEndTests
    {
        /// <summary>
        /// Port 0 makes the operating system pick a free port; the finally block stops the listener
        /// after the port has been read.
        /// </summary>
        static int FreePort()
        {
            var l = new TcpListener(IPAddress.Loopback, 0);
            l.Start();
            try { return ((IPEndPoint)l.LocalEndpoint).Port; } finally { l.Stop(); }
        }

        [Fact]
        public void TheToolsSignInThroughTheirService()
        {
            var root = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(typeof(EndToEndTests).Assembly.Location), "..", "..", "..", ".."));
            var exe = Path.Combine(root, "stubs", "BridgeTraderServer", "bin", "Debug", "BridgeTraderServer.exe");
            int http = FreePort(), remoting = FreePort();
            using (var server = Process.Start(new ProcessStartInfo("mono", $"\"{exe}\" --http-port {http} --remoting-port {remoting}") { UseShellExecute = false, RedirectStandardOutput = true }))
            {
                try
                {
                    var ready = server.StandardOutput.ReadLineAsync();
                    // A closed stream gives a null line, which is treated as empty so the
                    // assertion fails instead of throwing.
                    Assert.True(ready.Wait(30000) && (ready.Result ?? "").Contains("ready"));
                    using (var service = new EvtaTroTraderService("http://127.0.0.1:" + http, "customer", "customer1"))
                    {
                        service.Login();
                        Assert.Contains(service.GetCompanySymbols(), s => s.ShortSymbol == "EURUSD");
                    }
                }
                finally { if (!server.HasExited) server.Kill(); }
            }
        }
    }
}
