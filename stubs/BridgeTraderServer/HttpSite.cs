// Server stand-in for the BridgeTrader site: the HTTP pages that 001's CBridgeTrader asks for ("/t6?<page>&<query>"), the report page
// (html/common/Report.jsp), the session's tab pages and the dealer's route toggle (servlets/ProTraderUpdateRoute) that 017's windows open.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Security;
using System.Text;
using System.Text.RegularExpressions;
using System.Web;
using System.Xml.Linq;

namespace BridgeTraderServer
{
    public class HttpSite
    {
        readonly Market mMarket;
        readonly HttpListener mListener = new HttpListener();

        public HttpSite(Market market)
        {
            mMarket = market;
            mListener.Prefixes.Add("http://127.0.0.1:" + market.HttpPort + "/");
        }

        public void Start()
        {
            mListener.Start();
            mListener.BeginGetContext(OnContext, null);
        }

        void OnContext(IAsyncResult ar)
        {
            HttpListenerContext ctx;
            try { ctx = mListener.EndGetContext(ar); }
            catch (Exception) { return; }
            mListener.BeginGetContext(OnContext, null);
            string reply;
            try
            {
                string body;
                using (var r = new StreamReader(ctx.Request.InputStream, Encoding.UTF8)) body = r.ReadToEnd();
                reply = Answer(ctx.Request.Url.AbsolutePath, ctx.Request.Url.Query.TrimStart('?'), body);
            }
            catch (Exception ex) { reply = "ERROR: " + ex.Message; }
            var bytes = Encoding.UTF8.GetBytes(reply);
            ctx.Response.ContentType = reply.StartsWith("<html") ? "text/html; charset=utf-8" : "text/xml; charset=utf-8";
            ctx.Response.ContentLength64 = bytes.Length;
            ctx.Response.OutputStream.Write(bytes, 0, bytes.Length);
            ctx.Response.Close();
        }

        /// <summary>The query's tokens: the page first, then key=value pairs (or a bare session id), then the form body.</summary>
        static List<KeyValuePair<string, string>> Fields(string query, string body)
        {
            var list = new List<KeyValuePair<string, string>>();
            foreach (var part in (query + "&" + body).Split('&'))
            {
                if (part.Length == 0) continue;
                var i = part.IndexOf('=');
                list.Add(i < 0 ? new KeyValuePair<string, string>(HttpUtility.UrlDecode(part), "")
                               : new KeyValuePair<string, string>(HttpUtility.UrlDecode(part.Substring(0, i)), HttpUtility.UrlDecode(part.Substring(i + 1))));
            }
            return list;
        }

        static string Get(List<KeyValuePair<string, string>> f, string key) => f.FirstOrDefault(x => string.Equals(x.Key, key, StringComparison.OrdinalIgnoreCase)).Value;

        public string Answer(string path, string query, string body)
        {
            var f = Fields(query, body);
            if (path.EndsWith("/servlets/ProTraderUpdateRoute"))
                return Remoting.Service.UpdateRoute(Get(f, "sessID"), int.TryParse(Get(f, "lp_id"), out var lp) ? lp : -1, Get(f, "dealer_enabled") == "1" ? 1 : 0);
            if (path.EndsWith("/html/common/Report.jsp")) return Report(query, true);
            var tab = XElement.Parse(Xml.Tabs()).Elements("tab").FirstOrDefault(t => path.EndsWith((string)t.Element("url")));
            if (tab != null) return TabPage((string)tab.Attribute("id"), (string)tab.Element("name"), Get(f, "sessID"));
            if (!path.EndsWith("/t6")) return "<html><body><h1>" + SecurityElement.Escape(mMarket.SiteName) + "</h1><p>" + SecurityElement.Escape(path) + "</p></body></html>";
            var page = f.Count > 0 ? f[0].Key.TrimStart('/') : "";
            var bareSid = f.Skip(1).Select(x => x.Key).FirstOrDefault(k => mMarket.Session(k) != null);
            switch (page)
            {
                case "login":
                    var sid = mMarket.Login(Get(f, "uid"), Get(f, "pwd"), Get(f, "ssid"));
                    return sid == null ? "ERROR: invalid user, password or session" : Xml.Login(mMarket, sid);
                case "logoff":
                    mMarket.Logoff(Get(f, "ssid") ?? bareSid);
                    return "<logoff>OK</logoff>";
                case "version":
                    return "<bridgetrader><version>" + mMarket.Version + "</version></bridgetrader>";
                case "locales":
                    return "<locales><locale><country>US</country><lang>en</lang></locale><locale><country>DE</country><lang>de</lang></locale><locale><country>FR</country><lang>fr</lang></locale></locales>";
                case "tabprivs":
                    return Xml.Tabs();
                case "reports":
                    return Xml.Reports(mMarket.Person(mMarket.Session(Get(f, "ssid"))?.Person ?? 0));
                case "person":
                    if (mMarket.Session(Get(f, "ssid")) == null) return "ERROR: session expired";
                    var p = mMarket.Person(int.TryParse(Get(f, "p0"), out var n) ? n : 0);
                    return p == null ? "ERROR: unknown person" : Xml.Person(p);
                case "order":
                    var u = mMarket.Session(Get(f, "SessionID"));
                    if (u == null) return "ERROR: session expired";
                    var results = Orders.FromForm(mMarket, u, f);
                    Remoting.Service?.Deals(results);
                    return Xml.Results(results);
                default:
                    return Report(query + " " + body, false);
            }
        }

        /// <summary>
        /// A session tab's page (Xml.Tabs): Account the balances of the user's accounts, Reports links to the report page for each report the user has,
        /// News the market's current quotes.
        /// </summary>
        string TabPage(string id, string name, string sid)
        {
            var user = mMarket.Session(sid);
            if (user == null) return "ERROR: session expired";
            if (id == "1") return Xml.Html(name, Xml.Balances(mMarket, user, ""));
            if (id == "2")
                return "<html><head><title>" + SecurityElement.Escape(name) + "</title></head><body><h1>" + SecurityElement.Escape(name) + "</h1><ul>" + string.Concat(XElement.Parse(Xml.Reports(mMarket.Person(user.Person))).Elements().Select(r =>
                    "<li><a href=\"../html/common/Report.jsp?reportid=&quot;" + (string)r.Attribute("reportid") + "&quot; sessionid=&quot;" + sid + "&quot;\">" + SecurityElement.Escape((string)r.Attribute("name") + ": " + (string)r.Attribute("reportname")) + "</a></li>")) + "</ul></body></html>";
            lock (mMarket.Lock)
                return Xml.Html(name, new XElement("queryresults", mMarket.Symbols.Select(s => new XElement("row", new XElement("Product", s.LongName),
                    new XElement("Bid", Xml.N(s.Bid)), new XElement("Ask", Xml.N(s.Ask)), new XElement("Time", DateTime.UtcNow.ToString("u"))))).ToString());
        }

        /// <summary>
        /// A report request: attributes key="value" (the report servlet's XML rows, or Report.jsp's HTML page of them); the report id picks the report (Xml.Report),
        /// the coverage day / month / year a day, month or year up to the date.
        /// </summary>
        string Report(string text, bool html)
        {
            text = HttpUtility.UrlDecode(text);
            var a = Regex.Matches(text, "(\\w+)=\"([^\"]*)\"").Cast<Match>().ToDictionary(m => m.Groups[1].Value.ToLowerInvariant(), m => m.Groups[2].Value, StringComparer.OrdinalIgnoreCase);
            var user = a.Values.Select(v => mMarket.Session(v)).FirstOrDefault(x => x != null);
            if (user == null) return "ERROR: session expired";
            a.TryGetValue("personnumber", out var person);
            var id = a.TryGetValue("reportid", out var r) ? r : "POSIT";
            DateTime.TryParse(a.TryGetValue("date", out var d) ? d : "", CultureInfo.InvariantCulture, DateTimeStyles.None, out var date);
            a.TryGetValue("reportcoverage", out var coverage);
            var rows = Xml.Report(mMarket, user, id, person, date == default ? DateTime.UtcNow : date, coverage == "day" ? "S" : coverage == "month" ? "M" : coverage == "year" ? "Y" : "");
            if (rows == null) return "ERROR: unknown report " + id;
            return html ? Xml.Html(XElement.Parse(Xml.Reports(mMarket.Person(user.Person))).Elements().Where(x => (string)x.Attribute("reportid") == id).Select(x => (string)x.Attribute("reportname")).FirstOrDefault() ?? id, rows) : rows;
        }
    }
}
