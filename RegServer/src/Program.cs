/*
 * Finds executables in the running assembly's directory whose version-info product name starts
 * with "dansrv", and asks the user to pick one when several match. It then runs the chosen server
 * twice from the same start info: first with /UnregServer, then with /RegServer. Each run gets up
 * to ten seconds, and a nonzero exit code or a still-running process is reported with a pause for
 * ENTER. A failed unregistration only warns before registration goes ahead.
 */
using System;
using System.Collections;
using System.IO;
using System.Diagnostics;
using System.Security.Permissions;


namespace RegServer
{
	[RegistryPermissionAttribute(SecurityAction.Demand,Unrestricted=true)]

	class Program
	{

		static void Main(string[] args)
		{

            Process thisProcess = Process.GetCurrentProcess();
            FileInfo thisFile = new System.IO.FileInfo(System.Reflection.Assembly.GetEntryAssembly().Location); // under Mono MainModule is the mono binary

			//Find Server
			string serverDir = thisFile.DirectoryName;
            ArrayList serverFiles = new ArrayList();

            string[] files = Directory.GetFiles(serverDir);
            foreach (string file in files)
            {
                FileVersionInfo fv = FileVersionInfo.GetVersionInfo(file);
                string productName = fv.ProductName;
                FileInfo fi = new FileInfo(file);

                // Both tests ignore case, so "Srv.EXE" with product "DANSrv OPC" matches. A null
                // product name is rejected before ToLower is called on it.
                if (fi.Extension.ToLower() == ".exe" && productName != null && productName.ToLower().StartsWith("dansrv"))
                {
                    serverFiles.Add(file);
                }
            }
            if (serverFiles.Count == 0)
            {
                Console.WriteLine("No DANSrv OPC server EXE found in the directory \"" + serverDir + "\"");
                Console.WriteLine("Click ENTER to exit");
                Console.ReadLine();
                return;
            }
            // Defaults to the first match; the menu below replaces it when more than one server is
            // found.
            string server = (string)serverFiles[0];
            if (serverFiles.Count == 1)
            {
                Console.WriteLine("Server \"" + server + "\"");
            }
            else if(serverFiles.Count > 1)
            {
                Console.WriteLine("Servers in " + serverDir+":");
                for (int i = 0; i < serverFiles.Count; i++)
                {
                    FileInfo serverFileInfo = new FileInfo((string)serverFiles[i]);
                    Console.WriteLine((i + 1) +"  "+ serverFileInfo.Name);
                }
                int serverFileIndex = 0;
                // The index starts at 0 so the prompt runs at least once. Input that is out of
                // range or fails to parse leaves it outside 1..Count and asks again; with three
                // servers, "4" re-prompts and "2" selects serverFiles[1].
                while (serverFileIndex < 1 || serverFileIndex > serverFiles.Count)
                {
                    Console.WriteLine("Enter the number of the server to register.");
                    string serverNumberString = Console.ReadLine();
                    try
                    {
                        serverFileIndex = int.Parse(serverNumberString);
                    }
                    catch
                    {	
                    }
                }
                server = (string)serverFiles[serverFileIndex -1];
                Console.WriteLine("");
            }



			string serverArgsUnreg= "/UnregServer";
			string serverArgsReg= "/RegServer";

			//Set up and start process-create the server
			ProcessStartInfo pi=new ProcessStartInfo(server, serverArgsUnreg);

			//use the current working directory
			pi.WorkingDirectory=serverDir;

			//Unregister first
			Console.WriteLine("Unregister the Server first.");
			Process proc=Process.Start(pi); 
			// Waits at most 10000 ms; HasExited then tells a finished run from one still going.
			proc.WaitForExit(10000);
			if (proc.HasExited)
			{
				if (proc.ExitCode!=0)
				{
					// The "X" format prints the code in hex, so -1 shows as 0xFFFFFFFF.
					Console.WriteLine("Server execution for unregistration failed with error 0x" + proc.ExitCode.ToString("X"));
					Console.WriteLine("Click ENTER to continue");
					Console.ReadLine();
				}
			}
			else
			{
				Console.WriteLine("Server still executing for server unregistration");
				Console.WriteLine("Click ENTER to continue");
				Console.ReadLine();
			}

			Console.WriteLine("Register the Server.");
			// Only the arguments change, so registration reuses the same executable and working
			// directory.
			pi.Arguments= serverArgsReg;
			proc=Process.Start(pi); 
			proc.WaitForExit(10000);
			if (proc.HasExited)
			{
				if (proc.ExitCode!=0)
				{
					Console.WriteLine("Server execution for registration failed with error 0x" + proc.ExitCode.ToString("X"));
					Console.WriteLine("Click ENTER to continue");
					Console.ReadLine();
					return;
				}
			}
			else
			{
				Console.WriteLine("Server still executing for server registration");
				Console.WriteLine("Click ENTER to continue");
				Console.ReadLine();
				return;
			}
		}
	}
}
