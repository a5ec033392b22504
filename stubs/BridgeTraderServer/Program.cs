// Server stand-in for the BridgeTrader site, its remoting service and the prices service, on 127.0.0.1.
// mono BridgeTraderServer.exe [--http-port N] [--remoting-port M] [--data file.xml]
using System;
using System.IO;
using System.Threading;

namespace BridgeTraderServer
{
    public static class Program
    {
        public static int Main(string[] args)
        {
            string Arg(string name) { var i = Array.IndexOf(args, name); return i >= 0 && i + 1 < args.Length ? args[i + 1] : null; }
            var data = Arg("--data") ?? Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BridgeTraderServer.xml");
            var market = Market.Load(data);
            if (Arg("--http-port") != null) market.HttpPort = int.Parse(Arg("--http-port"));
            if (Arg("--remoting-port") != null) market.RemotingPort = int.Parse(Arg("--remoting-port"));
            new HttpSite(market).Start();
            Remoting.Start(market, System.Xml.Linq.XDocument.Load(data).Root.Elements("lp"));
            market.Start();
            market.Watch(data);
            Console.WriteLine("BridgeTraderServer ready: http://127.0.0.1:" + market.HttpPort + "/ remoting tcp://127.0.0.1:" + market.RemotingPort + "/");
            Console.Out.Flush();
            Thread.Sleep(Timeout.Infinite);
            return 0;
        }
    }
}
