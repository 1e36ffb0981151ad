// Stand-in for the DANSrv toolkit's generic OPC DA server executable (one renamed copy per device
// kind). Its <exe>.config names the plug-in (PlugInAssembly, PlugInClass), the ProgID, the TCP port
// on 127.0.0.1 it answers the OPCDA.NET stand-in on, and the LD_PRELOAD library a server opening
// the simulated controllers' pseudo-terminals needs under Mono (Preload).
//   /RegServer    registers the ProgID with the command line that starts this executable
//   /UnregServer  removes it
//   (no switch)   creates the plug-in class, calls Start, serves the item cache until killed
//   -Embedding    the same, started by a client (as COM does); ends when its last client leaves
// A client line is a request (fields separated by tabs, each URI-escaped); the answer's first field
// is an HRESULT:
//   STATUS -> hr            BROWSE -> hr, item IDs            ADD id -> hr, handle
//   READ h... -> hr, then value, quality, time stamp (FILETIME UTC) per handle
//   WRITE h value -> the plug-in's WriteNewItem result
using System;
using System.Collections.Generic;
using System.Configuration;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Threading;
using OPC.Common;

namespace DANSrv
{
    internal static class Program
    {
        private const int OPC_E_UNKNOWNITEMID = unchecked((int)0xC0040007);
        private static object plugin;
        private static int clients;
        private static bool closing;
        private static TcpListener listener;
        private static readonly object gate = new object();

        private static int Main(string[] args)
        {
            string exe = Assembly.GetEntryAssembly().Location;
            var cfg = ConfigurationManager.AppSettings;
            string progId = cfg["ProgID"];
            int port = int.Parse(cfg["Port"] ?? "0");
            if (progId == null || port == 0)
            {
                Console.Error.WriteLine(exe + ": no ProgID and Port in " + exe + ".config");
                return 1;
            }
            string arg = args.Length > 0 ? args[0].TrimStart('/', '-').ToLowerInvariant() : "";
            if (arg == "regserver")
            {
                string preload = cfg["Preload"];
                ServerRegistry.Register(progId, (string.IsNullOrEmpty(preload) ? "" : "LD_PRELOAD=" + preload + " ") +
                    "MONO_IOMAP=all exec mono \"" + exe + "\"", port);
                Console.WriteLine(progId + " registered: " + exe);
                return 0;
            }
            if (arg == "unregserver")
            {
                ServerRegistry.Unregister(progId);
                Console.WriteLine(progId + " unregistered");
                return 0;
            }

            listener = new TcpListener(IPAddress.Loopback, port);
            listener.Start();
            Assembly asm = Assembly.LoadFrom(Path.Combine(Path.GetDirectoryName(exe), cfg["PlugInAssembly"]));
            plugin = asm.CreateInstance(cfg["PlugInClass"], true);
            object rc = Call("Start");
            Console.WriteLine(progId + ": " + cfg["PlugInClass"] + ".Start returned " + rc + "; serving 127.0.0.1:" + port);
            bool embedding = arg == "embedding";
            while (true)
            {
                TcpClient c;
                try { c = listener.AcceptTcpClient(); }
                catch (SocketException) { Thread.Sleep(Timeout.Infinite); return 0; }
                lock (gate) clients++;
                new Thread(() => Serve(c, embedding)) { IsBackground = true }.Start();
            }
        }

        private static object Call(string name, params object[] args)
        {
            return plugin.GetType().GetMethod(name).Invoke(plugin, args);
        }

        private static void Serve(TcpClient c, bool embedding)
        {
            try
            {
                using (c)
                {
                    var reader = new StreamReader(c.GetStream());
                    var writer = new StreamWriter(c.GetStream()) { AutoFlush = true, NewLine = "\n" };
                    string line;
                    while ((line = reader.ReadLine()) != null)
                    {
                        string[] f = line.Split('\t');
                        for (int i = 0; i < f.Length; i++) f[i] = Uri.UnescapeDataString(f[i]);
                        List<string> answer = Answer(f);
                        for (int i = 0; i < answer.Count; i++) answer[i] = Uri.EscapeDataString(answer[i]);
                        writer.WriteLine(string.Join("\t", answer));
                    }
                }
            }
            catch (IOException)
            {
            }
            lock (gate) clients--;
            if (!embedding) return;
            Thread.Sleep(2000);
            // No client for 2 s: stop accepting before the plug-in closes, so no client connects meanwhile.
            lock (gate)
            {
                if (clients != 0 || closing) return;
                closing = true;
                listener.Stop();
            }
            Call("Close");
            Environment.Exit(0);
        }

        private static List<string> Answer(string[] f)
        {
            var a = new List<string> { "0" };
            switch (f[0])
            {
                case "STATUS":
                    break;
                case "BROWSE":
                    lock (ItemCache.Items)
                        foreach (CachedItem item in ItemCache.Items.Values) a.Add(item.ItemId);
                    break;
                case "ADD":
                    lock (ItemCache.Items)
                        foreach (var kv in ItemCache.Items)
                            if (kv.Value.ItemId == f[1]) a.Add(kv.Key.ToString());
                    if (a.Count == 1) a[0] = OPC_E_UNKNOWNITEMID.ToString();
                    break;
                case "READ":
                    lock (ItemCache.Items)
                        for (int i = 1; i < f.Length; i++)
                        {
                            ItemCache.Items.TryGetValue(int.Parse(f[i]), out CachedItem item);
                            a.Add(Convert.ToString(item?.Value));
                            a.Add(item == null ? "0" : item.Quality.ToString());
                            a.Add((item == null ? DateTime.Now : item.TimeStamp).ToFileTimeUtc().ToString());
                        }
                    break;
                case "WRITE":
                    a[0] = Convert.ToString(Call("WriteNewItem", int.Parse(f[1]), f[2]));
                    break;
                default:
                    a[0] = unchecked((int)0x80004001).ToString(); // E_NOTIMPL
                    break;
            }
            return a;
        }
    }
}
