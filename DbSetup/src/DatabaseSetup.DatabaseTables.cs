/*
 * Nests a DatabaseTables enumeration inside the partial DatabaseSetup class, giving each of its
 * twenty members an explicit integer code from 0 to 19.
 */
using System.Data.SqlClient;
using System.Windows.Forms;
using System.Diagnostics;

using Microsoft.SqlServer.Management.Common;
using Microsoft.SqlServer.Management.Smo;
using System.Data.SqlTypes;

using JalbeLia;

namespace DbSetup
{
    public partial class DatabaseSetup
    {
        /// <summary>
        /// The codes run 0 through 19 with no gaps, so any integer in that range casts to a named
        /// member, and renumbering changes which member a given integer maps to.
        /// </summary>
        public enum DatabaseTables
        {
            Equipment = 0,
            Loops = 1,
            Trend = 2,
            Alarm = 3,
            Program = 4,
            Synoptic = 5,
            Recipe = 6,
            Batch = 7,
            Security = 8,
            SecurityVariables = 9,
            BatchView = 10,
            AlarmLog = 11,
            DataLog = 12,
            EFT = 13,
            EventLog = 14,
            GlobalVariables = 15,
            StaticVariables = 16,
            RunningBatches = 17,
            UserDefinedEventLog = 18,
            BCVersion = 19
        }
    }
}
