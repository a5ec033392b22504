using System;
using System.Collections.Generic;

namespace PTJabber
{
    /// <summary>One message: who wrote it, its text and time, and (for sent text) whether the other side acknowledged it.</summary>
    public class ChatText
    {
        public string Id { get; set; }
        public string Text { get; set; }
        public DateTime Time { get; set; }
        public bool Acknowledged { get; set; }
    }

    /// <summary>A line of the conversation: the host's text and the client's answer to it (either may be missing).</summary>
    public class ChatLine
    {
        public ChatText Host { get; set; }
        public ChatText Client { get; set; }
    }

    /// <summary>The lines of a conversation. A message answering the other side's last line joins that line; any other starts a new one.</summary>
    public class ChatLines
    {
        readonly List<ChatLine> lines = new List<ChatLine>();

        public int Count => lines.Count;

        public ChatLine this[int index] => lines[index];

        public ChatText this[MessageIdentifier id] => id.IsClient ? lines[id.LineIndex].Client : lines[id.LineIndex].Host;

        public MessageIdentifier Add(bool isClient, string id, string text, DateTime time)
        {
            var chatText = new ChatText { Id = id, Text = text, Time = time };
            var last = lines.Count > 0 ? lines[lines.Count - 1] : null;
            if (last == null || (isClient ? last.Client != null || last.Host == null : last.Host != null || last.Client == null))
            {
                last = new ChatLine();
                lines.Add(last);
            }
            if (isClient) last.Client = chatText; else last.Host = chatText;
            return new MessageIdentifier(lines.Count - 1, isClient);
        }
    }
}
