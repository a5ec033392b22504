/*
 * Speaks just enough XMPP over a plain TCP stream for one chat session. Login runs synchronously:
 * it opens the stream, authenticates with SASL PLAIN, reopens the stream, binds a resource and
 * announces presence. It then starts a background reader thread that passes each top-level stanza
 * to Stanza and raises Closed once the stream ends or fails. Sending is serialized by sendLock, so
 * the reader thread and the UI can both write.
 */
using System;
using System.IO;
using System.Linq;
using System.Net.Sockets;
using System.Security;
using System.Text;
using System.Threading;
using System.Xml;
using System.Xml.Linq;

namespace PTJabber
{
    /// <summary>
    /// The part of XMPP the chat needs: stream open, SASL PLAIN login, resource bind, then stanzas
    /// in and out. Incoming stanzas are handed to Stanza on a reader thread.
    /// </summary>
    internal sealed class JabberClient : IDisposable
    {
        internal static readonly XNamespace Client = "jabber:client";
        internal static readonly XNamespace Receipts = "urn:xmpp:receipts";
        static readonly XNamespace Streams = "http://etherx.jabber.org/streams";
        static readonly XNamespace Sasl = "urn:ietf:params:xml:ns:xmpp-sasl";
        static readonly XNamespace Bind = "urn:ietf:params:xml:ns:xmpp-bind";
        /// <summary>
        /// This read timeout applies only during login, so a silent server makes Login throw
        /// instead of hanging.
        /// </summary>
        const int LoginTimeout_ms = 15000;

        readonly object sendLock = new object();
        TcpClient tcp;
        Stream stream;
        XmlReader reader;

        public event Action<XElement> Stanza;
        public event Action<Exception> Closed;

        public string Jid { get; private set; }

        /// <summary>Connects and logs in; throws when the server refuses the password or does not answer.</summary>
        public void Login(string host, int port, string user, string password, string resource)
        {
            tcp = new TcpClient(host, port) { ReceiveTimeout = LoginTimeout_ms };
            stream = tcp.GetStream();
            OpenStream(host);
            Send(new XElement(Sasl + "auth", new XAttribute("mechanism", "PLAIN"),
                Convert.ToBase64String(Encoding.UTF8.GetBytes("\0" + user + "\0" + password))));
            var reply = Next();
            if (reply == null || reply.Name != Sasl + "success")
                throw new UnauthorizedAccessException("Chat login refused for " + user + ": " + (reply == null ? "stream closed" : (reply.Elements().FirstOrDefault()?.Name.LocalName ?? "refused")));
            // After SASL succeeds, XMPP requires a fresh stream header, so the stream is opened
            // again before binding.
            OpenStream(host);
            Send(new XElement(Client + "iq", new XAttribute("type", "set"), new XAttribute("id", "bind1"),
                new XElement(Bind + "bind", new XElement(Bind + "resource", resource))));
            reply = Next();
            // The JID the server assigned is read from the bind reply; a missing one ends the
            // login with an IOException.
            Jid = reply?.Element(Bind + "bind")?.Element(Bind + "jid")?.Value ?? throw new IOException("Chat server did not bind a resource");
            Send(new XElement(Client + "presence"));
            // A timeout of 0 means no timeout, because the reader thread waits indefinitely for
            // stanzas.
            tcp.ReceiveTimeout = 0;
            new Thread(ReadLoop) { IsBackground = true, Name = "PTJabber reader" }.Start();
        }

        public void Send(XElement stanza) => Write(stanza.ToString(SaveOptions.DisableFormatting));

        void Write(string text)
        {
            var bytes = Encoding.UTF8.GetBytes(text);
            lock (sendLock) stream.Write(bytes, 0, bytes.Length);
        }

        /// <summary>Opens a (new) stream and reads the server's stream header and features.</summary>
        void OpenStream(string domain)
        {
            Write("<?xml version='1.0'?><stream:stream to='" + SecurityElement.Escape(domain) +
                "' xmlns='jabber:client' xmlns:stream='http://etherx.jabber.org/streams' version='1.0'>");
            // A new reader is created for each stream header; CloseInput = false leaves the
            // network stream open when a reader is dropped.
            reader = XmlReader.Create(stream, new XmlReaderSettings { CloseInput = false });
            reader.MoveToContent();
            var features = Next();
            if (features == null || features.Name != Streams + "features") throw new IOException("Chat server sent no stream features");
        }

        /// <summary>The next top-level element of the stream, or null when the server ends it.</summary>
        XElement Next()
        {
            while (reader.Read())
            {
                // Depth 1 means a direct child of stream:stream, so each stanza is loaded as a
                // whole element.
                if (reader.NodeType == XmlNodeType.Element && reader.Depth == 1)
                    using (var sub = reader.ReadSubtree()) return XElement.Load(sub);
                // The end tag of stream:stream means the server closed the stream, so null is
                // returned.
                if (reader.NodeType == XmlNodeType.EndElement && reader.Depth == 0) break;
            }
            return null;
        }

        void ReadLoop()
        {
            Exception error = null;
            try
            {
                for (var x = Next(); x != null; x = Next()) Stanza?.Invoke(x);
            }
            catch (Exception ex) { error = ex; }
            // The error is null when the server ended the stream normally.
            Closed?.Invoke(error);
        }

        public void Dispose()
        {
            // The closing tag is sent on a best-effort basis; write errors are ignored so the
            // socket is still closed.
            try { Write("</stream:stream>"); } catch (Exception) { }
            tcp?.Close();
        }
    }
}
