/*
 * Builds the SQL Server data source string used for database setup. The constructor reads a server
 * instance name from the local machine registry and falls back to the local SQLExpress instance
 * when the key or value is absent. Lookup failures are logged through the injected logger instead
 * of being rethrown.
 */
using System;
using System.IO;
using System.Diagnostics;
using System.Data;
using System.Data.SqlClient;
using System.Reflection;
using System.Windows.Forms;
using Microsoft.SqlServer.Management.Smo;
using Microsoft.Win32;



namespace DbSetup
{
    using JalbeLia;
    public partial class DatabaseSetup
    {
        private const string recipeDatabase = "RecipeDatabase";
        Assembly _assembly;
        Stream _imageStream;
        StreamReader _textStreamReader;
        JalbeLia eventLogger;
        /// <summary>
        /// Default used when the registry has no server name; a registry value of SQL2019 would
        /// become Data Source=.\SQL2019.
        /// </summary>
        string dataSource  =  "Data Source=.\\SQLExpress" ;
        string connectionOptions = "uid = '<user>'; pwd = '<password>';";

        StackTrace  sTrace = new StackTrace();

        public DatabaseSetup(JalbeLia eventlogger)
        {
            try
            {
                RegistryKey  Key = Registry.LocalMachine;
                // Stored before the registry lookup so the catch block can log a failure from
                // OpenSubKey or the cast.
                eventLogger = eventlogger;
                RegistryKey regKey = Key.OpenSubKey(@"Software\New Brunswick Scientific\MellaVia\Database");
                if (regKey != null)
                {
                    String regValue = (String)regKey.GetValue("DatabaseServer");
                    if (regValue != null)
                    {
                        dataSource  = "Data Source=.\\" + regValue;
                    }
                }

            }
            catch (Exception p_exp)
            {
                eventLogger.LogEvent(JalbeLia.LogType.Error, JalbeLia.LogTargets.File, " Databasesetup.DatabaseSetup " + p_exp.ToString());
            }

        }

        
    }
}
