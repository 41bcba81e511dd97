using System;
using System.Data.SQLite;
using System.IO;
using EvroRix;
using Microsoft.Win32;
using ValvoVex.Engine.SQLite;
using ValvoVex.Model;
using Xunit;

// The program keeps its state in ApplicationSpace's static members, so the tests run one at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace EvroRix.Tests
{
    /// <summary>
    /// What the cost tool's installer provides (the per-version keys and the two reference caches made from
    /// ReferenceData.sql), then the program's start, once: as the test fixture owner, so no box is shown.
    /// </summary>
    internal static class TestEnvironment
    {
        public static readonly string Root = Path.Combine(Path.GetTempPath(), "EvroRix.Tests");
        public static readonly string AppData = Path.Combine(Root, "AppData");
        private static bool s_started;

        public static void Start()
        {
            if (s_started) return;
            s_started = true;
            if (Directory.Exists(AppData)) Directory.Delete(AppData, true);
            Registry.CurrentUser.DeleteSubKeyTree(@"Software\PRICE Systems", false);
            Registry.CurrentUser.DeleteSubKeyTree(@"Software\TorsaNo", false);
            foreach (string company in new[] { "PRICE Systems", "TorsaNo" })
            {
                using (var key = Registry.CurrentUser.CreateSubKey(@"Software\" + company + @"\TruePlanning_16_4"))
                {
                    key.SetValue("AppDataPath", AppData);
                    key.SetValue("DataSetsDirectory", Path.Combine(AppData, "DataSets"));
                }
            }
            string script = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ReferenceData.sql"));
            foreach (string db in new[] { "CatalogCache", "Cache" })
            {
                string folder = Path.Combine(AppData, "TruePlanning_16_4", db);
                Directory.CreateDirectory(folder);
                using (var connection = new SQLiteConnection("DataSource = " + Path.Combine(folder, db)))
                {
                    connection.Open();
                    using (var command = new SQLiteCommand(script, connection)) command.ExecuteNonQuery();
                }
            }
            // The cost tool's data-set cache, with no data set yet, built as 019's callers build it.
            string dataSetCache = Path.Combine(AppData, "TruePlanning_16_4", "DataSetCache");
            Directory.CreateDirectory(dataSetCache);
            var engine = new SQLiteDBEngine();
            engine.CreateDatabase(Globals.MAIN_DATASETID, Path.Combine(dataSetCache, Globals.DATABASE_NAME_DATASET));
            engine.CreateTable(Globals.MAIN_DATASETID, Globals.CreateDataSetTableStructure(), Globals.CreateDataSetDBTableColDefs(), false);
            engine.DisconnectAllDatabases();
            Assert.True(new ApplicationSpace(GlobalDefinitions.ApplicationOwner.EvroRixFixture).Initialize(new string[0]));
        }

        public static string NewFolder(string name)
        {
            string folder = Path.Combine(Root, name);
            if (Directory.Exists(folder)) Directory.Delete(folder, true);
            Directory.CreateDirectory(folder);
            return folder;
        }
    }
}
