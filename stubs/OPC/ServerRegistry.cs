// Stands in for the part of the Windows registry where COM and OPC keep the OPC servers: the
// ProgID with the command line that starts its server (LocalServer32). Shared by the OPC server
// stand-in (/RegServer, /UnregServer) and the OPCDA.NET stand-in (server list, activation).
// One file per ProgID in a folder of this machine, each with the lines
//   LocalServer32=<command line that starts the server>
//   Port=<TCP port on 127.0.0.1 the server answers on>
using System;
using System.Collections.Generic;
using System.IO;

namespace OPC.Common
{
    internal static class ServerRegistry
    {
        internal const string Folder = "/tmp/bioreactor-opc/servers";

        internal static string[] ProgIds()
        {
            if (!Directory.Exists(Folder)) return new string[0];
            var ids = new List<string>();
            foreach (string f in Directory.GetFiles(Folder)) ids.Add(Path.GetFileName(f));
            return ids.ToArray();
        }

        // Returns false when the ProgID is not registered.
        internal static bool Lookup(string progId, out string command, out int port)
        {
            command = null;
            port = 0;
            string file = Path.Combine(Folder, progId);
            if (progId.Length == 0 || progId.IndexOfAny(new[] { '/', '\\' }) >= 0 || !File.Exists(file)) return false;
            foreach (string line in File.ReadAllLines(file))
            {
                if (line.StartsWith("LocalServer32=")) command = line.Substring(14);
                if (line.StartsWith("Port=")) port = int.Parse(line.Substring(5));
            }
            return command != null && port > 0;
        }

        internal static void Register(string progId, string command, int port)
        {
            Directory.CreateDirectory(Folder);
            File.WriteAllText(Path.Combine(Folder, progId), "LocalServer32=" + command + "\nPort=" + port + "\n");
        }

        internal static void Unregister(string progId)
        {
            File.Delete(Path.Combine(Folder, progId));
        }
    }
}
