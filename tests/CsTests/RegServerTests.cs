using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using Xunit;

namespace CsTests
{
    public class RegServerTests
    {
        private static readonly string BinDir = Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "..", "..", "..", "..", "bin"));

        /// <summary>
        /// RegServer, started from bin/ as the README says, lists the OPC server executables beside it
        /// (product name DANSrv), and the one picked gets unregistered and registered: its ProgID then
        /// names that executable in the registry the OPC clients read.
        /// </summary>
        [Fact]
        public void RegServerRegistersTheServerExecutableBesideIt()
        {
            // Started from another folder: RegServer looks beside itself, not in the working directory.
            var start = new ProcessStartInfo("mono", "\"" + Path.Combine(BinDir, "RegServer.exe") + "\"")
            {
                WorkingDirectory = "/",
                UseShellExecute = false,
                RedirectStandardInput = true,
                RedirectStandardOutput = true
            };
            start.EnvironmentVariables["MONO_IOMAP"] = "all";
            DateTime before = DateTime.Now.AddSeconds(-1);
            using (Process p = Process.Start(start))
            {
                string line, menu = "";
                while ((line = p.StandardOutput.ReadLine()) != null && !line.StartsWith("Enter the number"))
                    menu += line + "\n";
                Assert.StartsWith("Servers in " + BinDir, menu);
                string[] names = menu.Split('\n').Skip(1).Where(l => l.Length > 0).Select(l => l.Split(' ').Last()).ToArray();
                Assert.Equal(new[] { "BIOFLOPROAB.exe", "NBSAFS.exe", "NBSMODBUS.exe" }, names.OrderBy(n => n));
                p.StandardInput.WriteLine(Array.IndexOf(names, "NBSMODBUS.exe") + 1);
                string rest = p.StandardOutput.ReadToEnd();
                Assert.True(p.WaitForExit(30000));
                Assert.Contains("QUAVOVEX.NBSMODBUS unregistered", rest);
                Assert.Contains("QUAVOVEX.NBSMODBUS registered", rest);
            }
            var entry = new FileInfo("/tmp/bioreactor-opc/servers/QUAVOVEX.NBSMODBUS");
            Assert.True(entry.LastWriteTime >= before);
            Assert.Contains("\"" + Path.Combine(BinDir, "NBSMODBUS.exe") + "\"", File.ReadAllText(entry.FullName));
        }
    }
}
