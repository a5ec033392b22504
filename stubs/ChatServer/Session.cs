// Chat server stand-in: one client connection (stream open, SASL PLAIN login, resource bind, then message routing).
using System;
using System.IO;
using System.Net.Sockets;
using System.Security;
using System.Text;
using System.Xml;
using System.Xml.Linq;

namespace ChatServer
{
    class Session
    {
        static readonly XNamespace Client = "jabber:client";
        static readonly XNamespace Streams = "http://etherx.jabber.org/streams";
        static readonly XNamespace Sasl = "urn:ietf:params:xml:ns:xmpp-sasl";
        static readonly XNamespace Bind = "urn:ietf:params:xml:ns:xmpp-bind";
        static readonly XNamespace Stanzas = "urn:ietf:params:xml:ns:xmpp-stanzas";
        static int lastStreamId;

        readonly TcpClient tcp;
        readonly Stream stream;
        readonly object sendLock = new object();
        XmlReader reader;
        string domain;

        public string User { get; private set; }
        public string Jid { get; private set; }

        public Session(TcpClient tcp)
        {
            this.tcp = tcp;
            stream = tcp.GetStream();
        }

        public void Run()
        {
            try
            {
                OpenStream(new XElement(Sasl + "mechanisms", new XElement(Sasl + "mechanism", "PLAIN")));
                // Only SASL auth, resource bind and message stanzas are acted on here; presence
                // and other iq requests get no reply. Under the XMPP core rules, a server must
                // answer every get or set iq, with an error if it does not support the request.
                for (var x = Next(); x != null; x = Next())
                {
                    if (x.Name == Sasl + "auth" && User == null)
                    {
                        var parts = Encoding.UTF8.GetString(Convert.FromBase64String(x.Value)).Split('\0');
                        if (parts.Length != 3 || !Program.Users.TryGetValue(parts[1], out var user) || user.Password != parts[2])
                        {
                            Console.WriteLine("login refused: " + (parts.Length > 1 ? parts[1] : "?"));
                            Send(new XElement(Sasl + "failure", new XElement(Sasl + "not-authorized")).ToString(SaveOptions.DisableFormatting) + "</stream:stream>");
                            break;
                        }
                        User = parts[1];
                        Send(new XElement(Sasl + "success"));
                        OpenStream(new XElement(Bind + "bind"));
                    }
                    else if (User == null)
                        break;
                    else if (x.Name == Client + "iq" && x.Element(Bind + "bind") != null && Jid == null)
                    {
                        Jid = User + "/" + ((string)x.Element(Bind + "bind").Element(Bind + "resource") ?? "chat");
                        lock (Program.Sessions) Program.Sessions.Add(this);
                        Console.WriteLine("logged in: " + Jid);
                        Send(new XElement(Client + "iq", new XAttribute("type", "result"), new XAttribute("id", (string)x.Attribute("id") ?? ""),
                            new XElement(Bind + "bind", new XElement(Bind + "jid", Jid))));
                    }
                    else if (x.Name == Client + "message" && Jid != null)
                        Route(x);
                }
            }
            catch (Exception ex) { Console.WriteLine("session ended: " + ex.Message); }
            lock (Program.Sessions) Program.Sessions.Remove(this);
            try { Send("</stream:stream>"); } catch (Exception) { }
            tcp.Close();
        }

        /// <summary>Passes a message (or receipt) on from this user; one nobody can take goes back as service-unavailable.</summary>
        void Route(XElement message)
        {
            var to = (string)message.Attribute("to") ?? "";
            message.SetAttributeValue("from", Jid);
            var recipients = Program.Recipients(to);
            foreach (var s in recipients)
                try { s.Send(message); } catch (Exception ex) { Console.WriteLine("not delivered to " + s.Jid + ": " + ex.Message); }
            if (recipients.Count == 0 && (string)message.Attribute("type") != "error")
            {
                message.SetAttributeValue("from", to);
                message.SetAttributeValue("to", Jid);
                message.SetAttributeValue("type", "error");
                message.Add(new XElement(Client + "error", new XAttribute("type", "cancel"), new XElement(Stanzas + "service-unavailable")));
                Send(message);
            }
        }

        /// <summary>Reads the client's stream header and answers with ours and the features of this stage.</summary>
        void OpenStream(XElement feature)
        {
            reader = XmlReader.Create(stream, new XmlReaderSettings { CloseInput = false });
            reader.MoveToContent();
            if (reader.LocalName != "stream" || reader.NamespaceURI != Streams.NamespaceName) throw new IOException("not an XMPP stream");
            // Any domain the client names is accepted and echoed back. An XMPP server answers a
            // domain it does not serve with a host-unknown stream error.
            domain = reader.GetAttribute("to") ?? "127.0.0.1";
            Send("<?xml version='1.0'?><stream:stream from='" + SecurityElement.Escape(domain) + "' id='s" + System.Threading.Interlocked.Increment(ref lastStreamId) +
                "' xmlns='jabber:client' xmlns:stream='http://etherx.jabber.org/streams' version='1.0'>" +
                new XElement(Streams + "features", feature).ToString(SaveOptions.DisableFormatting));
        }

        XElement Next()
        {
            while (reader.Read())
            {
                if (reader.NodeType == XmlNodeType.Element && reader.Depth == 1)
                    using (var sub = reader.ReadSubtree()) return XElement.Load(sub);
                if (reader.NodeType == XmlNodeType.EndElement && reader.Depth == 0) break;
            }
            return null;
        }

        void Send(XElement stanza) => Send(stanza.ToString(SaveOptions.DisableFormatting));

        void Send(string text)
        {
            var bytes = Encoding.UTF8.GetBytes(text);
            lock (sendLock) stream.Write(bytes, 0, bytes.Length);
        }
    }
}
