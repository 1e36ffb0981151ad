using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Globalization;
using System.Linq;
using System.Reflection;
using System.Threading;
using DbSetup;
using Xunit;

namespace CsTests
{
    /// <summary>
    /// Database jobs of 002 DbSetup against the SQL Server stand-in (stubs/SqlServer, started by stubs/start).
    /// </summary>
    [Collection("SqlServer")]
    public class DbSetupTests
    {
        internal const string Recipe = "RecipeDatabase";
        internal const string Batch = "Batch";
        /// <summary>Own databases of this test run, so that runs side by side do not meet.</summary>
        internal static readonly string Run = System.Diagnostics.Process.GetCurrentProcess().Id.ToString();
        internal static readonly string BatchDb = "DbSetupTestBatch" + Run;
        private readonly DatabaseSetup db;

        public DbSetupTests()
        {
            // Numbers go into the SQL text in the current culture, as on the program's machines.
            Thread.CurrentThread.CurrentCulture = CultureInfo.GetCultureInfo("en-US");
            db = NewDatabaseSetup();
            EnsureDatabases(db);
        }

        internal static DatabaseSetup NewDatabaseSetup()
        {
            return new DatabaseSetup(new JalbeLia.JalbeLia(System.IO.Path.Combine(System.IO.Path.GetTempPath(), "CsTests-DbSetup.log"), "CsTests", true));
        }

        private static bool created;

        /// <summary>The recipe database through TroubleshootDb as the main window starts it, and a fresh batch database.</summary>
        internal static void EnsureDatabases(DatabaseSetup db)
        {
            if (created) return;
            // Message boxes are closed unanswered: another test run may be making the recipe database at the same time.
            WithDialogs(() => Assert.Equal(SqlInformation.SqlExceptionType.Success, db.TroubleshootDb(Recipe, "Recipe").SqlError));
            Drop(BatchDb);
            Assert.Equal(SqlInformation.SqlExceptionType.Success, NoDialog(() => db.CreateDb(BatchDb, "Batch")).SqlError);
            created = true;
        }

        /// <summary>
        /// Runs action on this thread while a timer closes the message boxes it opens, pressing Yes when yes is set;
        /// returns their texts.
        /// </summary>
        internal static List<string> WithDialogs(Action action, bool yes = false)
        {
            var messages = new List<string>();
            var timer = new System.Windows.Forms.Timer { Interval = 200 };
            timer.Tick += (s, e) =>
            {
                foreach (var f in System.Windows.Forms.Application.OpenForms.Cast<System.Windows.Forms.Form>().ToList())
                {
                    if (f.InvokeRequired || !f.Visible || f.GetType().Name != "MessageBoxForm") continue;
                    messages.Add((string)f.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(f));
                    var button = f.Controls.OfType<System.Windows.Forms.Button>().FirstOrDefault(b => b.Text.Replace("&", "") == "Yes");
                    if (yes && button != null) button.PerformClick(); else f.Close();
                }
            };
            timer.Start();
            try { action(); }
            finally { timer.Dispose(); }
            return messages;
        }

        /// <summary>Runs a DbSetup call that should open no message box; one that opens is closed and fails the test.</summary>
        internal static SqlInformation NoDialog(Func<SqlInformation> call)
        {
            SqlInformation info = null;
            Assert.Empty(WithDialogs(() => info = call()));
            return info;
        }

        internal static void Exec(string database, string sql)
        {
            using (var con = new SqlConnection(@"Data Source=.\SQLExpress;" + (database == null ? "" : "database=" + database + ";") + "uid = '<user>'; pwd = '<password>';"))
            {
                con.Open();
                new SqlCommand(sql, con).ExecuteNonQuery();
            }
        }

        internal static void Drop(string database)
        {
            SqlConnection.ClearAllPools();
            try { Exec(null, "DROP DATABASE [" + database + "]"); }
            catch (SqlException) { }
        }

        [Fact]
        public void CreateDbAndTroubleshootDbMakeMissingDatabasesAndKeepExistingOnes()
        {
            // The recipe database as the main window checks it at start: there, with its tables and rows.
            Assert.Equal(SqlInformation.SqlExceptionType.Success, NoDialog(() => db.TroubleshootDb(Recipe, "Recipe")).SqlError);
            var loops = new DataTable();
            Assert.Equal(SqlInformation.SqlExceptionType.Success, db.GetDb(loops, Recipe, "Loops").SqlError);
            Assert.Equal(28, loops.Columns.Count);

            // A missing database of the recipe layout is made by TroubleshootDb; a second call keeps its rows.
            string missing = "DbSetupTestMissing" + Run;
            Drop(missing);
            Assert.Equal(SqlInformation.SqlExceptionType.Success, NoDialog(() => db.TroubleshootDb(missing, "Recipe")).SqlError);
            Assert.Equal(SqlInformation.SqlExceptionType.Success, db.AddDb(new Recipe { RecipeName = "R1", DateTime = new DateTime(2026, 1, 2) }, missing, "Recipe").SqlError);
            Assert.Equal(SqlInformation.SqlExceptionType.Success, NoDialog(() => db.TroubleshootDb(missing, "Recipe")).SqlError);
            var recipes = new ArrayList();
            db.GetDb(ref recipes, missing, "Recipe");
            Assert.Equal("R1", ((Recipe)Assert.Single(recipes)).RecipeName);

            // CreateDb on a recipe database that exists offers to make it anew, and Yes drops it.
            SqlInformation again = null;
            Assert.Contains("has been deleted", Assert.Single(WithDialogs(() => again = db.CreateDb(missing, "Recipe"), yes: true)));
            Assert.Equal(SqlInformation.SqlExceptionType.DeletedDatabase, again.SqlError);
            Drop(missing);

            // A batch database with all its tables.
            string name = "DbSetupTestCreate" + Run;
            Drop(name);
            Assert.Equal(SqlInformation.SqlExceptionType.Success, NoDialog(() => db.CreateDb(name, "Batch")).SqlError);
            foreach (var table in new[] { "Batch", "Loops", "Email", "Equipment", "Trend", "Alarm", "Synoptic", "Program", "Security", "BatchView",
                "EFT", "DataLog", "AlarmLog", "EventLog", "UserDefinedEventLog", "StaticVariables", "GlobalVariables" })
            {
                var dt = new DataTable();
                Assert.True(SqlInformation.SqlExceptionType.Success == db.GetDb(dt, name, table).SqlError, table);
            }
            var dataLog = new DataTable();
            db.GetDb(dataLog, name, "DataLog");
            Assert.Equal(21, dataLog.Columns.Count);
            Assert.Equal(SqlInformation.SqlExceptionType.Success, NoDialog(() => db.TroubleshootDb(name, "Batch")).SqlError);
            Drop(name);
        }

        [Fact]
        public void TroubleshootDbDeletesABatchWhoseDatabaseFileIsGoneWhenTheUserSaysYes()
        {
            string name = "DbSetupTestGone" + Run;
            Drop(name);
            Assert.Equal(SqlInformation.SqlExceptionType.Success, NoDialog(() => db.CreateDb(name, "Batch")).SqlError);
            decimal id = 900000 + Environment.TickCount % 90000;
            db.AddDb(new Batch { BatchName = name, DateTime = new DateTime(2026, 1, 2) }, Recipe, "Batch");
            db.AddDb(new RunningBatches { BatchID = id, BatchName = name, Running = true }, Recipe, "RunningBatches");
            System.IO.File.Delete("/MellaVia/Database/" + name + ".mdf");
            SqlConnection.ClearAllPools(); // as at the next start of the program

            SqlInformation info = null;
            List<string> messages = WithDialogs(() => info = db.TroubleshootDb(name, "Batch"), yes: true);
            Assert.Contains(name + ".mdf file has been deleted", Assert.Single(messages));
            Assert.Equal(SqlInformation.SqlExceptionType.DeletedDatabase, info.SqlError);
            Assert.DoesNotContain(Read(Recipe, "Batch", "BatchID").Cast<Batch>(), b => b.BatchName == name);
            Assert.DoesNotContain(Read(Recipe, "RunningBatches", null).Cast<RunningBatches>(), b => b.BatchName == name);
            // The database itself was dropped, so it can be made again.
            Assert.Equal(SqlInformation.SqlExceptionType.Success, NoDialog(() => db.CreateDb(name, "Batch")).SqlError);
            Drop(name);
        }

        [Fact]
        public void AMissingDatabaseGivesItsErrorTypeNotAnException()
        {
            var dt = new DataTable();
            SqlInformation info = db.GetDb(dt, "DbSetupNoSuchDatabase", "Loops");
            Assert.Equal(SqlInformation.SqlExceptionType.CouldNotOpenDB, info.SqlError);
            Assert.False(string.IsNullOrEmpty(info.ExceptionMessage));
        }

        /// <summary>Key of each table; RunningBatches' BatchID is given by the caller.</summary>
        private static readonly (string Table, string Id, bool RecipeColumn)[] Tables =
        {
            ("Loops", "LoopID", true), ("Email", "EmailID", true), ("Equipment", "EquipmentID", true), ("Trend", "RecordID", true),
            ("Alarm", "AlarmID", true), ("Synoptic", "RecordID", true), ("Program", "RecordID", true), ("Security", "SecurityID", true),
            ("BatchView", "BatchViewID", true), ("Recipe", "RecipeID", false), ("Folder", "FolderID", false), ("Batch", "BatchID", false),
            ("RunningBatches", null, false), ("SecurityVariables", "SecurityVariableID", false), ("BCVersion", "BCVersionID", false),
            ("EFT", "EFTID", false), ("DataLog", "DataLogID", false), ("AlarmLog", "AlarmLogID", false), ("EventLog", "EventID", false),
            ("UserDefinedEventLog", "EventID", false), ("StaticVariables", "RecordID", false), ("GlobalVariables", "RecordID", false),
        };

        [Theory]
        [InlineData(Recipe, "Loops")] [InlineData(Batch, "Loops")]
        [InlineData(Recipe, "Email")] [InlineData(Batch, "Email")]
        [InlineData(Recipe, "Equipment")] [InlineData(Batch, "Equipment")]
        [InlineData(Recipe, "Trend")] [InlineData(Batch, "Trend")]
        [InlineData(Recipe, "Alarm")] [InlineData(Batch, "Alarm")]
        [InlineData(Recipe, "Synoptic")] [InlineData(Batch, "Synoptic")]
        [InlineData(Recipe, "Program")] [InlineData(Batch, "Program")]
        [InlineData(Recipe, "Security")] [InlineData(Batch, "Security")]
        [InlineData(Recipe, "BatchView")] [InlineData(Batch, "BatchView")]
        [InlineData(Recipe, "Recipe")] [InlineData(Recipe, "Folder")] [InlineData(Recipe, "Batch")] [InlineData(Recipe, "RunningBatches")]
        [InlineData(Recipe, "SecurityVariables")] [InlineData(Recipe, "BCVersion")]
        [InlineData(Batch, "EFT")] [InlineData(Batch, "DataLog")] [InlineData(Batch, "AlarmLog")] [InlineData(Batch, "EventLog")]
        [InlineData(Batch, "UserDefinedEventLog")] [InlineData(Batch, "StaticVariables")] [InlineData(Batch, "GlobalVariables")]
        public void RecordsAreAddedReadUpdatedAndDeletedFieldByField(string database, string table)
        {
            if (database == Batch) database = BatchDb;
            var spec = Tables.Single(t => t.Table == table);
            Type type = typeof(DatabaseSetup).Assembly.GetType("DbSetup." + table);
            bool recipeColumn = spec.RecipeColumn && database == Recipe;
            var before = new HashSet<decimal>(Read(database, table, spec.Id).Cast<object>().Select(o => Key(o, spec.Id)));

            object first = Sample(type, 0, recipeColumn);
            Assert.Equal(SqlInformation.SqlExceptionType.Success, db.AddDb(first, database, table).SqlError);
            object second = Sample(type, 51, recipeColumn);
            if (table != "RunningBatches")
                Assert.Equal(SqlInformation.SqlExceptionType.Success, db.AddDb(new ArrayList { second }, database, table).SqlError);
            else
                db.AddDb(second, database, table);

            ArrayList read = Mine(database, table, spec.Id, before);
            Assert.Equal(2, read.Count);
            AssertSame(first, read[0], spec.Id, table);
            AssertSame(second, read[1], spec.Id, table);
            var dataTable = new DataTable();
            Assert.Equal(SqlInformation.SqlExceptionType.Success, db.GetDb(dataTable, database, table).SqlError);
            Assert.Equal(before.Count + 2, dataTable.Rows.Count);

            object changed = Sample(type, 101, recipeColumn);
            PropertyInfo id = type.GetProperty(spec.Id ?? "BatchID");
            id.SetValue(changed, id.GetValue(read[0], null), null);
            SqlInformation update = db.UpdateDb(changed, database, table);
            Assert.Equal(SqlInformation.SqlExceptionType.Success, update.SqlError);
            Assert.Equal(1, update.NumberofRowsEffected);
            read = Mine(database, table, spec.Id, before);
            AssertSame(changed, read[0], spec.Id, table);
            AssertSame(second, read[1], spec.Id, table);

            if (table == "Folder" || table == "Security") return; // DeleteDb has no case for them
            SqlInformation delete = db.DeleteDb(read[1], database, table);
            Assert.Equal(SqlInformation.SqlExceptionType.Success, delete.SqlError);
            Assert.Equal(1, delete.NumberofRowsEffected);
            Assert.Single(Mine(database, table, spec.Id, before));
        }

        [Fact]
        public void DatesKeepTheirDayAndMonthUnderADayFirstCulture()
        {
            // The samples are dated 4 March, which a month-first reading of day-first text makes 3 April.
            Thread.CurrentThread.CurrentCulture = CultureInfo.GetCultureInfo("en-GB");
            try
            {
                foreach (var (database, table) in new[] { (Recipe, "Recipe"), (Recipe, "Batch"), (Batch, "EFT"), (Batch, "DataLog"),
                    (Batch, "AlarmLog"), (Batch, "EventLog"), (Batch, "UserDefinedEventLog"), (Batch, "StaticVariables") })
                    RecordsAreAddedReadUpdatedAndDeletedFieldByField(database, table);
            }
            finally
            {
                Thread.CurrentThread.CurrentCulture = CultureInfo.GetCultureInfo("en-US");
            }
        }

        [Fact]
        public void RecipeRowsAreCopiedIntoABatchDatabaseKeepingTheirIDs()
        {
            string name = "DbSetupTestCopy" + Run;
            Drop(name);
            Assert.Equal(SqlInformation.SqlExceptionType.Success, NoDialog(() => db.CreateDb(name, "Batch")).SqlError);
            foreach (var table in new[] { "Loops", "Email", "Equipment", "Trend", "Alarm", "Synoptic", "Program", "Batch", "Security", "BatchView" })
            {
                var spec = Tables.Single(t => t.Table == table);
                Type type = typeof(DatabaseSetup).Assembly.GetType("DbSetup." + table);
                var before = new HashSet<decimal>(Read(Recipe, table, spec.Id).Cast<object>().Select(o => Key(o, spec.Id)));
                db.AddDb(Sample(type, 0, spec.RecipeColumn), Recipe, table);
                db.AddDb(Sample(type, 51, spec.RecipeColumn), Recipe, table);
                // The second of two new rows: its ID is not the one a new batch table would give it.
                ArrayList recipeRows = new ArrayList { Mine(Recipe, table, spec.Id, before)[1] };

                SqlInformation info = db.AddRecipeToBatchDb(recipeRows, name, table);
                Assert.True(SqlInformation.SqlExceptionType.Success == info.SqlError, table + ": " + info.ExceptionMessage);
                ArrayList copied = Read(name, table, spec.Id);
                object expected = recipeRows[0], actual = Assert.Single(copied);
                Assert.Equal(type.GetProperty(spec.Id).GetValue(expected, null), type.GetProperty(spec.Id).GetValue(actual, null));
                foreach (PropertyInfo p in type.GetProperties())
                {
                    if ((p.Name == "RecipeID" && spec.RecipeColumn) || (table == "Batch" && p.Name == "FolderID")) continue;
                    Assert.True(Equals(p.GetValue(expected, null), p.GetValue(actual, null)), table + "." + p.Name);
                }
            }
            Drop(name);
        }

        [Fact]
        public void CreateCurrentStatusDTGivesTheStatusColumns()
        {
            var dt = new DataTable();
            Assert.Equal(SqlInformation.SqlExceptionType.Success, db.CreateCurrentStatusDT(dt).SqlError);
            Assert.Equal(new[] { "LoopID", "Loop Name", "SP", "PV", "Output", "Mode", "Units", "Quality", "Time Stamp", "ControlMode",
                "Totalizer", "DeadBand", "Proportional", "Integral", "Derivative", "SPL", "SPH" }, dt.Columns.Cast<DataColumn>().Select(c => c.ColumnName));
            Assert.Equal(typeof(DateTime), dt.Columns["Time Stamp"].DataType);
        }

        [Fact]
        public void RecipeRowsAreReadFilteredAndSavedThroughADataTable()
        {
            decimal one = 900000 + Environment.TickCount % 90000, two = one + 1;
            foreach (var (recipeId, inActive) in new[] { (one, false), (one, true), (two, false) })
                db.AddDb(new Loops { LoopName = "L" + recipeId, RecipeID = recipeId, InActive = inActive }, Recipe, "Loops");
            Func<IEnumerable, int> ours = rows => rows.Cast<object>().Count(r => r is DataRow
                ? (decimal)((DataRow)r)["RecipeID"] == one || (decimal)((DataRow)r)["RecipeID"] == two
                : ((Loops)r).RecipeID == one || ((Loops)r).RecipeID == two);

            var active = new DataTable();
            Assert.Equal(SqlInformation.SqlExceptionType.Success, db.GetDb(one, active, Recipe, "Loops").SqlError);
            Assert.Single(active.Rows);
            var notInActive = new ArrayList();
            db.GetDb(ref notInActive, false, Recipe, "Loops");
            Assert.Equal(2, ours(notInActive));
            var all = new DataTable();
            db.GetDb(true, all, Recipe, "Loops");
            Assert.Equal(3, ours(all.Rows));

            // The recipe's rows are edited in the DataTable and saved.
            active.Rows[0]["AliasName"] = "Edited";
            Assert.Equal(SqlInformation.SqlExceptionType.Success, db.UpdateDb(one, active, Recipe, "Loops").SqlError);
            var loops = new ArrayList();
            db.GetDb(ref loops, one, Recipe, "Loops");
            Assert.Equal("Edited", ((Loops)Assert.Single(loops)).AliasName);

            Assert.Equal(2, db.DeleteDb(one, Recipe, "Loops").NumberofRowsEffected);
            loops.Clear();
            db.GetDb(ref loops, Recipe, "Loops");
            Assert.Equal(1, ours(loops));
            db.DeleteDb(two, Recipe, "Loops");
        }

        private static decimal Key(object o, string id)
        {
            return (decimal)o.GetType().GetProperty(id ?? "BatchID").GetValue(o, null);
        }

        /// <summary>The rows whose IDs were not in the table before, by ID.</summary>
        internal ArrayList Mine(string database, string table, string id, HashSet<decimal> before)
        {
            return new ArrayList(Read(database, table, id).Cast<object>().Where(o => !before.Contains(Key(o, id))).ToList());
        }

        internal ArrayList Read(string database, string table, string id)
        {
            var al = new ArrayList();
            SqlInformation info = db.GetDb(ref al, database, table);
            Assert.True(SqlInformation.SqlExceptionType.Success == info.SqlError, table + ": " + info.ExceptionMessage);
            PropertyInfo key = al.Count == 0 ? null : al[0].GetType().GetProperty(id ?? "BatchID");
            return new ArrayList(al.Cast<object>().OrderBy(o => (decimal)key.GetValue(o, null)).ToList());
        }

        /// <summary>A record whose every field differs from the others and from records made with another offset.</summary>
        internal static object Sample(Type type, int offset, bool recipeColumn)
        {
            object o = Activator.CreateInstance(type);
            int i = 0;
            foreach (PropertyInfo p in type.GetProperties())
            {
                i++;
                Type t = Nullable.GetUnderlyingType(p.PropertyType) ?? p.PropertyType;
                object v;
                if (t == typeof(string)) v = p.Name.Substring(0, Math.Min(p.Name.Length, 20)) + (i + offset);
                else if (t == typeof(decimal)) v = (decimal)(i + offset + 1);
                else if (t == typeof(int)) v = i + offset + 1;
                else if (t == typeof(float)) v = i + offset + 0.5f;
                else if (t == typeof(bool)) v = (i + offset) % 2 == 0;
                else if (t == typeof(DateTime)) v = new DateTime(2026, 3, 4, 5, 6, 7).AddMinutes(i + offset);
                else continue;
                if (p.Name == "RecipeID" && !recipeColumn && type != typeof(Recipe) && type != typeof(Batch)) v = 0m;
                if (type == typeof(RunningBatches) && p.Name == "BatchID") v = 900000m + offset + Environment.TickCount % 90000;
                p.SetValue(o, v, null);
            }
            return o;
        }

        private static void AssertSame(object expected, object actual, string id, string table)
        {
            foreach (PropertyInfo p in expected.GetType().GetProperties())
            {
                if (p.Name == id) continue;
                Assert.True(Equals(p.GetValue(expected, null), p.GetValue(actual, null)),
                    table + "." + p.Name + ": expected " + p.GetValue(expected, null) + ", read " + p.GetValue(actual, null));
            }
        }
    }
}
