// Chat server stand-in: the XMPP chat server (and its support workgroups) that PTJabber.TraderChat logs in to, on 127.0.0.1.
// mono ChatServer.exe [port]   (port 5222 by default; users from ChatServer.users beside the exe)
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Threading;

namespace ChatServer
{
    static class Program
    {
        /// <summary>Users by e-mail: password and the workgroup the user staffs (or null).</summary>
        public static readonly Dictionary<string, (string Password, string Workgroup)> Users = new Dictionary<string, (string, string)>(StringComparer.OrdinalIgnoreCase);
        public static readonly List<Session> Sessions = new List<Session>();

        static void Main(string[] args)
        {
            int port = args.Length > 0 ? int.Parse(args[0]) : 5222;
            foreach (var line in File.ReadAllLines(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ChatServer.users")))
            {
                var f = line.Split((char[])null, StringSplitOptions.RemoveEmptyEntries);
                if (f.Length >= 2 && !f[0].StartsWith("#")) Users[f[0]] = (f[1], f.Length > 2 ? f[2] : null);
            }
            var listener = new TcpListener(IPAddress.Loopback, port);
            listener.Start();
            Console.WriteLine("Chat server stand-in ready on 127.0.0.1:" + port + ", " + Users.Count + " users");
            while (true)
            {
                var session = new Session(listener.AcceptTcpClient());
                new Thread(session.Run) { IsBackground = true }.Start();
            }
        }

        /// <summary>Sessions that a message to this address reaches: its user's, or for &lt;id&gt;@workgroup.&lt;domain&gt; those of the users staffing workgroup id.</summary>
        public static List<Session> Recipients(string to)
        {
            var bare = to.Split('/')[0];
            var at = bare.IndexOf('@');
            bool toWorkgroup = at > 0 && bare.Substring(at + 1).StartsWith("workgroup.", StringComparison.OrdinalIgnoreCase);
            lock (Sessions)
                return Sessions.Where(s => toWorkgroup
                    ? string.Equals(Users[s.User].Workgroup, bare.Substring(0, at), StringComparison.OrdinalIgnoreCase)
                    : string.Equals(s.User, bare, StringComparison.OrdinalIgnoreCase) && (bare == to || s.Jid == to)).ToList();
        }
    }
}
