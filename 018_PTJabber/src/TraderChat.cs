/*
 * Embeds a chat window for the trader that talks to the workgroup through JabberClient.
 * SetLoginInfo logs in synchronously and wires the client's events. Incoming stanzas arrive on the
 * reader thread and update the shared ChatLines under a lock, and all drawing is queued to the UI
 * thread with Post. Outgoing lines are stored in pending by message id until a receipt marks them
 * acknowledged. The history is redrawn in full from ChatLines after each change.
 */
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Drawing;
using System.Threading;
using System.Windows.Forms;
using System.Xml.Linq;
using CybeBex.Strings;
using EvtaTro.ProTrader.Model.Interfaces;
using FxBPricesInterfaces;
using static EvtaTro.ProTrader.Model.Interfaces.LoggerConstants;

namespace PTJabber
{
    /// <summary>
    /// The trader's chat with the support workgroup: logs in to the chat server (XMPP) as the user's
    /// e-mail, shows the conversation (host lines and the client's own lines) and sends what the user
    /// enters, asking for a receipt, which marks the line acknowledged.
    /// </summary>
    public class TraderChat : UserControl
    {
        const int DefaultXmppPort = 5222;
        static readonly XNamespace Nick = "http://jabber.org/protocol/nick";

        public static ILogger Logger { get; set; }
        public static PTStrings PTResourceStrings { get; set; }

        public event EventHandler MessageReceived;
        public event EventHandler MessageAcknowledged;

        readonly RichTextBox history = new RichTextBox { Name = "History", Dock = DockStyle.Fill, ReadOnly = true, BackColor = SystemColors.Window };
        readonly TextBox entry = new TextBox { Name = "EnteredText", Dock = DockStyle.Fill };
        readonly Button send = new Button { Name = "SendButton", Dock = DockStyle.Right, Text = "Send" };
        readonly Label status = new Label { Name = "Status", Dock = DockStyle.Bottom, AutoSize = false, Height = 18 };
        readonly ChatLines lines = new ChatLines();
        /// <summary>
        /// Maps each outgoing message id to its line until the matching receipt arrives; the map
        /// and lines share the lines lock.
        /// </summary>
        readonly Dictionary<string, MessageIdentifier> pending = new Dictionary<string, MessageIdentifier>();
        JabberClient client;
        /// <summary>
        /// statusKey keeps the resource key rather than the translated text, so UpdateLanguage can
        /// translate the status again.
        /// </summary>
        string clientId, nick, workgroup, peer, statusKey = PTStrings.Captions.statusDisconnected;
        /// <summary>
        /// Incremented atomically to make outgoing ids m1, m2, and so on.
        /// </summary>
        int lastMessageId;

        public TraderChat()
        {
            var entryPanel = new Panel { Dock = DockStyle.Bottom, Height = 24 };
            entryPanel.Controls.Add(entry);
            entryPanel.Controls.Add(send);
            Controls.Add(history);
            Controls.Add(entryPanel);
            Controls.Add(status);
            send.Click += (s, e) => SendEntered();
            // Enter sends the text, and SuppressKeyPress stops the key from reaching the text box.
            entry.KeyDown += (s, e) => { if (e.KeyCode == Keys.Enter) { e.SuppressKeyPress = true; SendEntered(); } };
            // A missing or non-numeric ChatPort setting falls back to 5222.
            Port = int.TryParse(ConfigurationManager.AppSettings["ChatPort"], out var port) ? port : DefaultXmppPort;
        }

        /// <summary>The chat server's port (setting ChatPort, XMPP's 5222 by default); the host is the ChatURL given to SetLoginInfo.</summary>
        public int Port { get; set; }

        /// <summary>Prices remote whose server time stamps the lines.</summary>
        public IFxBPricesRemote2 FxBRemote { get; set; }

        public Font ReceivedTextFont { get; set; } = DefaultFont;
        public Color ReceivedTextColor { get; set; } = Color.Black;
        public Font SentTextFont { get; set; } = DefaultFont;
        public Color SentTextColor { get; set; } = Color.Navy;
        public Font DateTimeFont { get; set; } = DefaultFont;
        public Color DateTimeColor { get; set; } = Color.Gray;
        public Font DealerIdTextFont { get; set; } = DefaultFont;
        public Color DealerIdTextColor { get; set; } = Color.DarkRed;
        public Font ClientIdTextFont { get; set; } = DefaultFont;
        public Color ClientIdTextColor { get; set; } = Color.DarkBlue;
        public Font EnteredTextFont { get; set; } = DefaultFont;
        public Color EnteredTextColor { get; set; } = Color.Black;

        /// <summary>
        /// Logs in (blocking) to the chat server at <paramref name="server"/> as <paramref name="email"/>; the conversation
        /// goes to <paramref name="workgroupAddress"/> until someone else writes. Throws when the login fails.
        /// </summary>
        public void SetLoginInfo(string userId, string password, string server, string firstName, string lastName,
            string resource, string email, string workgroupAddress)
        {
            // Any previous session is dropped first; because client becomes null, that session's
            // Closed event is ignored.
            Logout();
            clientId = userId;
            nick = (firstName + " " + lastName).Trim();
            // Replies go to the workgroup until someone else writes, at which point OnStanza moves
            // peer to that sender.
            workgroup = peer = workgroupAddress;
            SetStatus(PTStrings.Captions.statusConnecting);
            var jabber = new JabberClient();
            // The lambdas capture this JabberClient, so OnClosed can tell a stale connection from
            // the current one.
            jabber.Stanza += x => OnStanza(jabber, x);
            jabber.Closed += error => OnClosed(jabber, error);
            try
            {
                jabber.Login(server, Port, email, password, resource);
            }
            catch (Exception ex)
            {
                // On failure client is never assigned, so the status shows the error while the
                // caller still gets the exception.
                jabber.Dispose();
                Logger?.WriteToLog("Chat login to " + server + ":" + Port + " as " + email + " failed: " + ex.Message, LogLevel.Error);
                SetStatus(PTStrings.Errors.connectError);
                throw;
            }
            // client is assigned only after a successful login, so SendEntered ignores input until
            // then.
            client = jabber;
            Logger?.WriteToLog("Chat logged in as " + jabber.Jid, LogLevel.Info);
            SetStatus(PTStrings.Captions.statusConnected);
        }

        public void UpdateLanguage()
        {
            send.Text = GetString(PTStrings.Captions.actionSend);
            status.Text = GetString(statusKey);
        }

        /// <summary>Shows the lines and the entry box in the fonts and colours set.</summary>
        public void ApplyStyle()
        {
            entry.Font = EnteredTextFont;
            entry.ForeColor = EnteredTextColor;
            ShowLines();
        }

        static string GetString(string key) => PTResourceStrings?.GetValueWithDefault(key, key) ?? key;

        /// <summary>
        /// Lines are stamped with the price server's time when FxBRemote is set, otherwise with
        /// UTC.
        /// </summary>
        DateTime Now => FxBRemote?.ServerTime ?? DateTime.UtcNow;

        void SendEntered()
        {
            var text = entry.Text.Trim();
            // A local copy is taken because the reader thread can set client to null at any time.
            var jabber = client;
            if (text.Length == 0 || jabber == null) return;
            var id = "m" + Interlocked.Increment(ref lastMessageId);
            // The line is added before sending and drawn grey until its receipt arrives; a send
            // failure leaves it grey.
            lock (lines) pending[id] = lines.Add(true, clientId, text, Now);
            try
            {
                jabber.Send(new XElement(JabberClient.Client + "message", new XAttribute("to", peer), new XAttribute("id", id), new XAttribute("type", "chat"),
                    new XElement(JabberClient.Client + "body", text), new XElement(Nick + "nick", nick), new XElement(JabberClient.Receipts + "request")));
            }
            catch (Exception ex)
            {
                Logger?.WriteToLog("Chat send failed: " + ex.Message, LogLevel.Error);
                SetStatus(PTStrings.Captions.statusDisconnected);
            }
            entry.Clear();
            ShowLines();
        }

        /// <summary>Runs on the reader thread: messages, receipts and errors for the conversation.</summary>
        void OnStanza(JabberClient jabber, XElement x)
        {
            if (x.Name != JabberClient.Client + "message") return;
            var from = (string)x.Attribute("from") ?? "";
            // The resource after '/' is dropped so the sender can be compared with the workgroup
            // address.
            var bareFrom = from.Split('/')[0];
            try
            {
                if ((string)x.Attribute("type") == "error")
                {
                    Logger?.WriteToLog("Chat message to " + from + " refused: " + x, LogLevel.Warning);
                    // An error from the workgroup itself is shown as the workgroup being closed;
                    // errors from other senders are only logged.
                    if (string.Equals(bareFrom, workgroup, StringComparison.OrdinalIgnoreCase)) SetStatus(PTStrings.Captions.statusChatWorkgroupClosed);
                    return;
                }
                var received = x.Element(JabberClient.Receipts + "received");
                if (received != null)
                {
                    lock (lines)
                    {
                        // An unknown or repeated receipt id is ignored, so each line is
                        // acknowledged at most once.
                        if (!pending.TryGetValue((string)received.Attribute("id") ?? "", out var line)) return;
                        pending.Remove((string)received.Attribute("id"));
                        lines[line].Acknowledged = true;
                    }
                    Post(() => { ShowLines(); MessageAcknowledged?.Invoke(this, EventArgs.Empty); });
                    return;
                }
                var body = (string)x.Element(JabberClient.Client + "body");
                if (body == null) return;
                // Without a nick element, the sender is shown by the part of the address before
                // '@'.
                var senderId = (string)x.Element(Nick + "nick") ?? bareFrom.Split('@')[0];
                lock (lines) lines.Add(false, senderId, body, Now);
                // Later sends go to whoever wrote last.
                peer = bareFrom;
                var id = (string)x.Attribute("id");
                // A receipt is returned only when the sender asked for one and gave an id; the
                // reply id is "r" followed by that id.
                if (x.Element(JabberClient.Receipts + "request") != null && id != null)
                    jabber.Send(new XElement(JabberClient.Client + "message", new XAttribute("to", from), new XAttribute("id", "r" + id),
                        new XElement(JabberClient.Receipts + "received", new XAttribute("id", id))));
                Post(() => { ShowLines(); MessageReceived?.Invoke(this, EventArgs.Empty); });
            }
            catch (Exception ex)
            {
                Logger?.WriteToLog("Chat message from " + from + " not handled: " + ex.Message, LogLevel.Error);
            }
        }

        void OnClosed(JabberClient jabber, Exception error)
        {
            // Closes of replaced or logged-out clients are ignored.
            if (jabber != client) return;
            client = null;
            Logger?.WriteToLog("Chat connection closed" + (error == null ? "" : ": " + error.Message), LogLevel.Warning);
            SetStatus(PTStrings.Captions.statusDisconnected);
        }

        void SetStatus(string key)
        {
            statusKey = key;
            Post(() => status.Text = GetString(key));
        }

        /// <summary>Runs on the control's thread once it has a window, else here.</summary>
        void Post(Action action)
        {
            if (IsDisposed) return;
            // Before the window handle exists the action runs on the calling thread, and
            // OnHandleCreated redraws the history later.
            if (IsHandleCreated) BeginInvoke(action); else action();
        }

        void ShowLines()
        {
            // The whole history is rebuilt, which keeps acknowledgement colours and line order
            // current.
            history.Clear();
            lock (lines)
            {
                for (int i = 0; i < lines.Count; i++)
                {
                    var line = lines[i];
                    // The host text goes first unless the client's text is strictly earlier; a
                    // line with only one side shows just that side.
                    bool hostFirst = line.Client == null || (line.Host != null && line.Host.Time <= line.Client.Time);
                    Append(hostFirst ? line.Host : line.Client, !hostFirst);
                    Append(hostFirst ? line.Client : line.Host, hostFirst);
                }
            }
        }

        void Append(ChatText text, bool isClient)
        {
            if (text == null) return;
            AppendStyled(text.Time.ToString("HH:mm:ss") + " ", DateTimeFont, DateTimeColor);
            AppendStyled(text.Id + ": ", isClient ? ClientIdTextFont : DealerIdTextFont, isClient ? ClientIdTextColor : DealerIdTextColor);
            // Client text stays grey until acknowledged, then takes SentTextColor.
            AppendStyled(text.Text + Environment.NewLine, isClient ? SentTextFont : ReceivedTextFont,
                isClient ? (text.Acknowledged ? SentTextColor : SystemColors.GrayText) : ReceivedTextColor);
        }

        void AppendStyled(string text, Font font, Color color)
        {
            // An empty selection is placed at the end so the font and colour apply only to the
            // appended text.
            history.SelectionStart = history.TextLength;
            history.SelectionLength = 0;
            history.SelectionFont = font;
            history.SelectionColor = color;
            history.AppendText(text);
        }

        void Logout()
        {
            // client is cleared before disposing, so the Closed event from that client is ignored.
            var jabber = client;
            client = null;
            jabber?.Dispose();
        }

        protected override void OnHandleCreated(EventArgs e)
        {
            base.OnHandleCreated(e);
            // Lines added before the handle existed are drawn once the window is created.
            ShowLines();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing) Logout();
            base.Dispose(disposing);
        }
    }
}
