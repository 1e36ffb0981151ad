// Stand-in for OPCDA.NET, the OPC DA client library that 008 SelLoops and 011 BCDataLogger call:
// only the members they use, written from their calls. There is no COM here: a server is known by
// its ProgID in the registry stand-in (ServerRegistry.cs, written by the server's /RegServer),
// and its items are reached over TCP on 127.0.0.1 (the OPC server stand-in, stubs/OPC/Server).
// Like COM activation, Connect starts the registered server when it is not running.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Net.Sockets;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Threading;
using System.Windows.Forms;
using OPC.Common;

namespace OPC
{
    /// <summary>Lists the OPC servers registered on a computer.</summary>
    public class OpcServerBrowser
    {
        private readonly string machine;

        public OpcServerBrowser() : this("") { }

        public OpcServerBrowser(string machine)
        {
            this.machine = machine;
        }

        /// <summary>The ProgIDs of the servers registered on the computer.</summary>
        public void GetServerList(out string[] list)
        {
            if (!ComApi.IsThisComputer(machine))
                throw new COMException("The RPC server is unavailable.", HRESULTS.RPC_S_SERVER_UNAVAILABLE);
            list = ServerRegistry.ProgIds();
        }
    }

    public class HRESULTS
    {
        internal const int S_OK = 0;
        internal const int E_FAIL = unchecked((int)0x80004005);
        internal const int REGDB_E_CLASSNOTREG = unchecked((int)0x80040154);
        internal const int CO_E_SERVER_EXEC_FAILURE = unchecked((int)0x80080005);
        internal const int RPC_S_SERVER_UNAVAILABLE = unchecked((int)0x800706BA);
        internal const int RPC_E_DISCONNECTED = unchecked((int)0x80010108);
        internal const int OPC_E_INVALIDHANDLE = unchecked((int)0xC0040001);

        public static bool Failed(int hr)
        {
            return hr < 0;
        }
    }
}

namespace OPC.Common
{
    public class ComApi
    {
        /// <summary>The computers of the network. Only this computer is reachable (over 127.0.0.1).</summary>
        public static string[] EnumComputers()
        {
            return new[] { Environment.MachineName };
        }

        internal static bool IsThisComputer(string machine)
        {
            return string.IsNullOrEmpty(machine) || machine == "127.0.0.1" ||
                string.Equals(machine, "localhost", StringComparison.OrdinalIgnoreCase) ||
                string.Equals(machine, Environment.MachineName, StringComparison.OrdinalIgnoreCase);
        }
    }
}

namespace OPCDA
{
    /// <summary>The server status that GetStatus fills.</summary>
    public class SERVERSTATUS
    {
    }

    public enum OPCDATASOURCE
    {
        OPC_DS_CACHE = 1
    }
}

namespace OPCDA.NET
{
    using OPC;

    /// <summary>One connection to an OPC DA server.</summary>
    public class OpcServer
    {
        private TcpClient tcp;
        private StreamReader reader;
        private StreamWriter writer;
        private readonly object gate = new object();
        private readonly List<OpcGroup> groups = new List<OpcGroup>();

        public OpcServer() { }

        public int Connect(string progId)
        {
            return Connect("", progId);
        }

        public int Connect(string machine, string progId)
        {
            Disconnect();
            if (!ComApi.IsThisComputer(machine)) return HRESULTS.RPC_S_SERVER_UNAVAILABLE;
            if (!ServerRegistry.Lookup(progId, out string command, out int port)) return HRESULTS.REGDB_E_CLASSNOTREG;
            TcpClient c = TryConnect(port);
            if (c == null)
            {
                // Not running: start it as COM would, then wait for it to answer.
                Process.Start(new ProcessStartInfo("/bin/sh", "-c '" + command + " -Embedding'") { UseShellExecute = false });
                for (int i = 0; i < 300 && c == null; i++)
                {
                    Thread.Sleep(200);
                    c = TryConnect(port);
                }
                if (c == null) return HRESULTS.CO_E_SERVER_EXEC_FAILURE;
            }
            lock (gate)
            {
                tcp = c;
                reader = new StreamReader(c.GetStream());
                writer = new StreamWriter(c.GetStream()) { AutoFlush = true, NewLine = "\n" };
            }
            return HRESULTS.S_OK;
        }

        private static TcpClient TryConnect(int port)
        {
            var c = new TcpClient();
            try
            {
                c.Connect("127.0.0.1", port);
                return c;
            }
            catch (SocketException)
            {
                c.Close();
                return null;
            }
        }

        public void Disconnect()
        {
            OpcGroup[] gs;
            lock (groups) gs = groups.ToArray();
            foreach (OpcGroup g in gs) RemoveGroup(g, true);
            lock (gate)
            {
                if (tcp != null) tcp.Close();
                tcp = null;
            }
        }

        public int GetStatus(ref OPCDA.SERVERSTATUS status)
        {
            string[] r = Request("STATUS");
            int hr = int.Parse(r[0]);
            if (!HRESULTS.Failed(hr)) status = new OPCDA.SERVERSTATUS();
            return hr;
        }

        public OpcGroup AddGroup(string name, bool active, int updateRate, int hClientGroup, out int rc)
        {
            rc = int.Parse(Request("STATUS")[0]);
            if (HRESULTS.Failed(rc)) return null;
            var g = new OpcGroup(this, name, updateRate, hClientGroup);
            lock (groups) groups.Add(g);
            g.Active = active;
            return g;
        }

        public void RemoveGroup(OpcGroup group, bool force)
        {
            if (group == null) return;
            group.Active = false;
            lock (groups) groups.Remove(group);
        }

        /// <summary>One request to the server: the fields of its answer; the first is the HRESULT.</summary>
        internal string[] Request(params string[] fields)
        {
            lock (gate)
            {
                if (tcp == null) return new[] { HRESULTS.E_FAIL.ToString() };
                try
                {
                    var escaped = new string[fields.Length];
                    for (int i = 0; i < fields.Length; i++) escaped[i] = Uri.EscapeDataString(fields[i]);
                    writer.WriteLine(string.Join("\t", escaped));
                    string line = reader.ReadLine();
                    if (line == null) throw new IOException("server closed the connection");
                    string[] r = line.Split('\t');
                    for (int i = 0; i < r.Length; i++) r[i] = Uri.UnescapeDataString(r[i]);
                    return r;
                }
                catch (IOException)
                {
                    tcp.Close();
                    tcp = null;
                    return new[] { HRESULTS.RPC_E_DISCONNECTED.ToString() };
                }
            }
        }
    }

    public class OPCItemDef
    {
        public string AccessPath = "";
        public string ItemID;
        public int HandleClient;
        public bool Active = true;
    }

    public class OPCItemResult
    {
        public int Error;
        public int HandleServer;
    }

    public class OPCItemState
    {
        public int HandleClient;
        public object DataValue;
        public short Quality;
        /// <summary>UTC, as a Windows FILETIME (DateTime.FromFileTimeUtc).</summary>
        public long TimeStamp;
    }

    public class DataChangeEventArgs : EventArgs
    {
        public OPCItemState[] sts;
    }

    public delegate void DataChangeEventHandler(object sender, DataChangeEventArgs e);

    /// <summary>A group of items of one server, read and written together.</summary>
    public class OpcGroup
    {
        private class Entry
        {
            public int ServerItem;
            public int HandleClient;
            public bool Active;
            public string Last;
        }

        private readonly OpcServer server;
        private readonly string name;
        private readonly int updateRate;
        private readonly int hClientGroup;
        private readonly Dictionary<int, Entry> entries = new Dictionary<int, Entry>();
        private int nextHandle = 1;
        private bool active;
        private bool advised;
        private System.Threading.Timer timer;
        private int busy;

        /// <summary>Raised every update period with the items whose value, quality or time stamp changed.</summary>
        public event DataChangeEventHandler DataChanged;

        internal OpcGroup(OpcServer server, string name, int updateRate, int hClientGroup)
        {
            this.server = server;
            this.name = name;
            this.updateRate = Math.Max(updateRate, 100);
            this.hClientGroup = hClientGroup;
        }

        public bool Active
        {
            get { return active; }
            set
            {
                active = value;
                Schedule();
            }
        }

        public int AddItems(OPCItemDef[] defs, out OPCItemResult[] results)
        {
            results = new OPCItemResult[defs.Length];
            int hr = HRESULTS.S_OK;
            for (int i = 0; i < defs.Length; i++)
            {
                string[] r = server.Request("ADD", defs[i].ItemID ?? "");
                results[i] = new OPCItemResult { Error = int.Parse(r[0]) };
                if (HRESULTS.Failed(results[i].Error))
                {
                    hr = 1; // S_FALSE: some items failed
                    continue;
                }
                lock (entries)
                {
                    results[i].HandleServer = nextHandle++;
                    entries[results[i].HandleServer] = new Entry { ServerItem = int.Parse(r[1]), HandleClient = defs[i].HandleClient, Active = defs[i].Active };
                }
            }
            return hr;
        }

        public int AdviseIOPCDataCallback()
        {
            advised = true;
            Schedule();
            return HRESULTS.S_OK;
        }

        public int Read(OPCDA.OPCDATASOURCE source, int[] hServer, out OPCItemState[] states)
        {
            return ReadItems(hServer, out states);
        }

        public int Write(int[] hServer, object[] values, out int[] errors)
        {
            errors = new int[hServer.Length];
            int hr = HRESULTS.S_OK;
            for (int i = 0; i < hServer.Length; i++)
            {
                Entry e;
                lock (entries) entries.TryGetValue(hServer[i], out e);
                errors[i] = e == null ? HRESULTS.OPC_E_INVALIDHANDLE :
                    int.Parse(server.Request("WRITE", e.ServerItem.ToString(), Convert.ToString(values[i], CultureInfo.InvariantCulture))[0]);
                if (errors[i] != 0) hr = 1;
            }
            return hr;
        }

        public int RemoveItems(int[] hServer, out int[] errors)
        {
            errors = new int[hServer.Length];
            lock (entries)
                for (int i = 0; i < hServer.Length; i++)
                    if (!entries.Remove(hServer[i])) errors[i] = HRESULTS.OPC_E_INVALIDHANDLE;
            return HRESULTS.S_OK;
        }

        private int ReadItems(int[] hServer, out OPCItemState[] states)
        {
            var found = new Entry[hServer.Length];
            var items = new List<string> { "READ" };
            lock (entries)
                for (int i = 0; i < hServer.Length; i++)
                {
                    entries.TryGetValue(hServer[i], out found[i]);
                    items.Add(found[i] == null ? "-1" : found[i].ServerItem.ToString());
                }
            string[] r = server.Request(items.ToArray());
            int hr = int.Parse(r[0]);
            states = new OPCItemState[hServer.Length];
            for (int i = 0; i < hServer.Length; i++)
            {
                // A failed request (server gone) gives every item bad quality.
                bool ok = !HRESULTS.Failed(hr) && found[i] != null;
                states[i] = new OPCItemState
                {
                    HandleClient = found[i] == null ? 0 : found[i].HandleClient,
                    DataValue = ok ? r[1 + 3 * i] : null,
                    Quality = ok ? short.Parse(r[2 + 3 * i]) : (short)0,
                    TimeStamp = ok ? long.Parse(r[3 + 3 * i]) : DateTime.UtcNow.ToFileTimeUtc()
                };
            }
            return hr;
        }

        private void Schedule()
        {
            bool run = active && advised;
            if (run && timer == null) timer = new System.Threading.Timer(Tick, null, 0, updateRate);
            if (!run && timer != null)
            {
                timer.Dispose();
                timer = null;
            }
        }

        private void Tick(object state)
        {
            if (Interlocked.Exchange(ref busy, 1) == 1) return;
            try
            {
                int[] handles;
                lock (entries)
                {
                    var hs = new List<int>();
                    foreach (var kv in entries) if (kv.Value.Active) hs.Add(kv.Key);
                    handles = hs.ToArray();
                }
                if (handles.Length == 0) return;
                ReadItems(handles, out OPCItemState[] states);
                var changed = new List<OPCItemState>();
                lock (entries)
                    for (int i = 0; i < handles.Length; i++)
                    {
                        if (!entries.TryGetValue(handles[i], out Entry e)) continue;
                        // As in OPC DA, a change of value or quality is reported, not a new time stamp alone.
                        string now = states[i].DataValue + "\t" + states[i].Quality;
                        if (now != e.Last) changed.Add(states[i]);
                        e.Last = now;
                    }
                DataChangeEventHandler h = DataChanged;
                if (changed.Count > 0 && h != null && active) h(this, new DataChangeEventArgs { sts = changed.ToArray() });
            }
            finally
            {
                Interlocked.Exchange(ref busy, 0);
            }
        }
    }

    /// <summary>The item tree of a server, split on ".", as Windows Forms tree nodes.</summary>
    public class BrowseTree
    {
        private static readonly ConditionalWeakTable<TreeNode, string> itemIds = new ConditionalWeakTable<TreeNode, string>();
        private readonly OpcServer server;
        private TreeNode[] root;
        private ImageList images;

        public BrowseTree(OpcServer server)
        {
            this.server = server;
        }

        public int CreateTree()
        {
            string[] r = server.Request("BROWSE");
            int hr = int.Parse(r[0]);
            if (HRESULTS.Failed(hr)) return hr;
            var top = new TreeNode("");
            for (int i = 1; i < r.Length; i++)
            {
                TreeNode parent = top;
                foreach (string part in r[i].Split('.'))
                {
                    TreeNode child = null;
                    foreach (TreeNode n in parent.Nodes)
                        if (n.Text == part) child = n;
                    parent = child ?? parent.Nodes.Add(part);
                }
                itemIds.Remove(parent);
                itemIds.Add(parent, r[i]);
            }
            root = new TreeNode[top.Nodes.Count];
            top.Nodes.CopyTo(root, 0);
            top.Nodes.Clear();
            return hr;
        }

        /// <summary>The top nodes of the tree, or Nothing before CreateTree.</summary>
        public TreeNode[] Root()
        {
            return root;
        }

        /// <summary>Blank 16x16 images for the tree views (the callers use indices up to 28).</summary>
        public ImageList ImageList
        {
            get
            {
                if (images == null)
                {
                    images = new ImageList();
                    for (int i = 0; i < 29; i++) images.Images.Add(new Bitmap(16, 16));
                }
                return images;
            }
        }

        /// <summary>True for a node that is an item (a leaf) of a browse tree.</summary>
        public bool isItem(TreeNode node)
        {
            return node != null && itemIds.TryGetValue(node, out _);
        }

        /// <summary>The item ID of an item node; "" for any other node.</summary>
        public string ItemName(TreeNode node)
        {
            return node != null && itemIds.TryGetValue(node, out string id) ? id : "";
        }
    }
}
