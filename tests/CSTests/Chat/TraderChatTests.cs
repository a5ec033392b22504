/*
 * Starts a chat server process once for the test class on a free loopback port, then drives the
 * chat control entirely through reflection, loading it from its assembly by name.
 * ChatServerStandIn binds a listener to port 0 to get a port, passes that port to the server and
 * waits until the server's first output line contains "ready". xUnit shares one fixture instance
 * across the class's tests through IClassFixture and disposes it after the last one. Each test
 * signs users in on that port, types into the control's entry box, clicks its send button and
 * waits on signals set by the control's events before it reads the history text.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Threading;
using System.Threading.Tasks;
using Xunit;

namespace CSTests.Chat
{
    /// <summary>Runs the chat server stand-in (stubs/ChatServer) as a child process on a free 127.0.0.1 port.</summary>
    public sealed class ChatServerStandIn : IDisposable
    {
        public readonly int Port;
        readonly Process process;

        public ChatServerStandIn()
        {
            // Port 0 lets the operating system choose a free port; the listener is stopped at once
            // so the child process can bind the same port.
            var l = new TcpListener(IPAddress.Loopback, 0);
            l.Start();
            Port = ((IPEndPoint)l.LocalEndpoint).Port;
            l.Stop();
            // The folder four levels above the test assembly is taken as the root that holds the
            // stubs tree.
            var root = Path.GetFullPath(Path.Combine(Path.GetDirectoryName(typeof(ChatServerStandIn).Assembly.Location), "..", "..", "..", ".."));
            var exe = Path.Combine(root, "stubs", "ChatServer", "bin", "Debug", "ChatServer.exe");
            // The only argument is the port; standard output is redirected so the ready line can
            // be read.
            process = Process.Start(new ProcessStartInfo("mono", "\"" + exe + "\" " + Port) { UseShellExecute = false, RedirectStandardOutput = true });
            // The first output line signals readiness: no line within 20 seconds, an end of stream
            // (null) or a line without "ready" all count as a failed start.
            var ready = process.StandardOutput.ReadLineAsync();
            if (!ready.Wait(20000) || ready.Result == null || !ready.Result.Contains("ready"))
            {
                // The process is killed before throwing, because no fixture object exists to be
                // disposed later when the constructor throws.
                Dispose();
                throw new InvalidOperationException("The chat server stand-in did not start");
            }
        }

        public void Dispose()
        {
            // The process is killed only if it is still running; the Process handle is released
            // either way.
            if (!process.HasExited) process.Kill();
            process.Dispose();
        }
    }

    public class TraderChatTests : IClassFixture<ChatServerStandIn>
    {
        const string Workgroup = "support@workgroup.127.0.0.1";
        readonly ChatServerStandIn server;

        public TraderChatTests(ChatServerStandIn server) { this.server = server; }

        // Driven by reflection: this test project has no reference to System.Windows.Forms, the control's base.
        static object Member(object o, string name, BindingFlags kind, params object[] args) =>
            o.GetType().InvokeMember(name, kind | BindingFlags.Public | BindingFlags.Instance, null, o, args);

        /// <summary>
        /// Controls.Find with true searches every nested child and returns an array, and element 0
        /// is taken, so an unknown name throws at GetValue.
        /// </summary>
        static object Child(object chat, string name) =>
            ((Array)Member(Member(chat, "Controls", BindingFlags.GetProperty), "Find", BindingFlags.InvokeMethod, name, true)).GetValue(0);

        /// <summary>
        /// The handler is an EventHandler, so the named event must have that delegate type; it only
        /// sets the signal, letting the test wait on another thread.
        /// </summary>
        static void On(object chat, string evt, ManualResetEventSlim signal) =>
            chat.GetType().GetEvent(evt).AddEventHandler(chat, new EventHandler((s, e) => signal.Set()));

        /// <summary>
        /// The password defaults to the user id, and the part of the email before '@' is passed as
        /// the first name, which is why history lines read "customer Trader: ...".
        /// </summary>
        IDisposable Login(string userId, string email, string password = null)
        {
            var chat = (IDisposable)Activator.CreateInstance(Type.GetType("PTJabber.TraderChat, PTJabber", true));
            Member(chat, "Port", BindingFlags.SetProperty, server.Port);
            Member(chat, "SetLoginInfo", BindingFlags.InvokeMethod, userId, password ?? userId, "127.0.0.1", email.Split('@')[0], "Trader", "ProTrader", email, Workgroup);
            return chat;
        }

        static void Say(object chat, string text)
        {
            Member(Child(chat, "EnteredText"), "Text", BindingFlags.SetProperty, text);
            Member(Child(chat, "SendButton"), "PerformClick", BindingFlags.InvokeMethod);
        }

        static string Text(object chat, string name) => (string)Member(Child(chat, name), "Text", BindingFlags.GetProperty);

        [Fact]
        public void MessageToWorkgroupReachesSupportIsAcknowledgedAndAnswered()
        {
            // Both users stay signed in for the whole exchange and are disposed together at the
            // end.
            using (IDisposable customer = Login("1001", "customer@127.0.0.1"), dealer = Login("2001", "dealer@127.0.0.1"))
            {
                var dealerGot = new ManualResetEventSlim();
                var customerAcked = new ManualResetEventSlim();
                var customerGot = new ManualResetEventSlim();
                // The handlers are attached before the first message, so no event is missed.
                On(dealer, "MessageReceived", dealerGot);
                On(customer, "MessageAcknowledged", customerAcked);
                On(customer, "MessageReceived", customerGot);

                Say(customer, "Quote EURUSD 1M please");
                Assert.True(dealerGot.Wait(10000), "support user got the workgroup message");
                Assert.True(customerAcked.Wait(10000), "receipt came back");
                Assert.Contains("customer Trader: Quote EURUSD 1M please", Text(dealer, "History"));

                Say(dealer, "1.0850 / 1.0852");
                Assert.True(customerGot.Wait(10000), "answer reached the customer");
                Assert.Contains("dealer Trader: 1.0850 / 1.0852", Text(customer, "History"));
            }
        }

        [Fact]
        public void WrongPasswordIsRefused()
        {
            // The call goes through reflection, which wraps the exception thrown inside the called
            // member in a TargetInvocationException; the inner one is checked.
            var refused = Assert.Throws<TargetInvocationException>(() => Login("1001", "customer@127.0.0.1", "wrong"));
            Assert.IsType<UnauthorizedAccessException>(refused.InnerException);
        }
    }
}
