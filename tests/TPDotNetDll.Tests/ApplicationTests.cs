using System;
using System.Data;
using System.IO;
using System.Linq;
using Microsoft.Win32;
using TPDotNetDll.Database;
using Xunit;

namespace TPDotNetDll.Tests
{
    public class ApplicationTests
    {
        [Fact]
        public void ApplicationInfoReadsTheClientKey()
        {
            TestEnvironment.SetClientKey();
            var info = new ApplicationInfo(typeof(ApplicationInfo).Assembly);
            Assert.Equal("TPDotNetDll", info.Name);
            Assert.Equal(2052u, info.CountryCode);
            Assert.Equal("/opt/tp", info.InstallDir);
            Assert.Equal(Path.Combine(TestEnvironment.AppData, info.GetTruePlanningName()), info.GetApplicationInAppDataPath());
            Assert.Equal(@"file://127.0.0.1//opt/tp/help\TruePlanner\TruePlanner.htm#cshid=Main", info.GetHelpUrl("Main"));
            Assert.Equal(TestEnvironment.ClientKeyPath, info.GetHKCUClientKeyPath());
        }

        [Fact]
        public void ApplicationInfoFallsBackOrFailsWithoutRegistryValues()
        {
            TestEnvironment.SetClientKey(countryCode: "9999", installDir: null, helpDir: null);
            var info = new ApplicationInfo(typeof(ApplicationInfo).Assembly);
            Assert.Equal(1033u, info.CountryCode);
            string assemblyFolder = Path.GetDirectoryName(typeof(ApplicationInfo).Assembly.Location);
            Assert.Equal(assemblyFolder, info.InstallDir);
            Assert.EndsWith(@"\1033\Help\TruePlanner\TruePlanner.htm", info.GetHelpUrl(""));

            Assert.Equal("", new ApplicationInfo(null).Name);
            Registry.CurrentUser.DeleteSubKeyTree(TestEnvironment.ClientKeyPath, false);
            Assert.Equal("Invalid help registry!", Assert.Throws<Exception>(() => new ApplicationInfo(typeof(ApplicationInfo).Assembly)).Message);
        }

        [Fact]
        public void LicenseInfoIsRefused()
        {
            var license = new LicenseInfo(LicenseManager.CPLicenseManager.FRAMEWORK_ENTITY_TYPE_BOEEXPRESS_M, 1033);
            Assert.False(license.IsLicensed);
            Assert.False(string.IsNullOrEmpty(license.ErrorMessage));
            Assert.StartsWith("Expiration Date: ", license.DetailInformation);
        }

        [Fact]
        public void DatabaseConnectsAndRunsQueries()
        {
            TestEnvironment.SetClientKey();
            var info = new ApplicationInfo(typeof(ApplicationInfo).Assembly);
            string folder = Path.Combine(info.GetApplicationInAppDataPath(), "Cache");
            if (Directory.Exists(folder)) Directory.Delete(folder, true);
            Directory.CreateDirectory(folder);

            var connections = new Connections();
            Assert.True(connections.SwitchConnection("Cache"));
            Assert.Equal(Path.Combine(folder, "Cache"), connections.SQLiteDBFile);
            Assert.True(File.Exists(connections.SQLiteDBFile));

            var guid = Guid.NewGuid();
            Recordset.ExecuteNonQuery(connections.Connection, "CREATE TABLE Rates (Id GUID, Name TEXT, Year INTEGER, Rate REAL, Stamp DATETIME, Data BLOB)");
            Recordset.ExecuteNonQuery(connections.Connection,
                "INSERT INTO Rates VALUES ('" + guid + "', 'Labor', 2024, 1.25, '2024-03-01 10:00:00', X'0102'); INSERT INTO Rates VALUES (NULL, NULL, 2025, 2.5, '2025-01-01', NULL)");

            DataTable table = Recordset.ReadDataTable(connections.Connection, "SELECT Name, Rate FROM Rates ORDER BY Year");
            Assert.Equal(new object[] { "Labor", 1.25 }, table.Rows[0].ItemArray);
            DataSet set = Recordset.ReadDataSet(connections.Connection, "SELECT Year FROM Rates; SELECT COUNT(*) AS N FROM Rates");
            Assert.Equal(2, set.Tables.Count);
            Assert.Equal(2L, set.Tables[1].Rows[0]["N"]);

            RecordReader reader = Recordset.ExecuteReader(connections.Connection, "SELECT * FROM Rates ORDER BY Year");
            Assert.True(reader.Read());
            Assert.Equal(guid, reader.ReadGuid("Id"));
            Assert.Equal("Labor", reader.ReadString("Name"));
            Assert.Equal(2024, reader.ReadLong("Year"));
            Assert.Equal(1.25, reader.ReadDouble("Rate"));
            Assert.Equal(new DateTime(2024, 3, 1, 10, 0, 0), reader.ReadDate("Stamp"));
            Assert.Equal(new byte[] { 1, 2 }, reader.ReadByteArray("Data"));
            Assert.True(reader.Read());
            Assert.Equal("", reader.ReadString("Name"));
            Assert.Null(reader.ReadByteArray("Data"));
            Assert.False(reader.Read());
            connections.ClearConnectionInfo();
            Assert.Null(connections.Connection);
        }

        [Fact]
        public void DatabaseErrorPaths()
        {
            TestEnvironment.SetClientKey();
            var connections = new Connections();
            // The folder of the database is not created by the connection.
            Assert.Throws<Exception>(() => connections.SwitchConnection("NoSuchFolder"));
            Assert.False(connections.IsValid);

            Assert.Equal(0, Recordset.ReadDataTable("not a connection", "SELECT 1").Rows.Count);
            Assert.Null(Recordset.ExecuteReader("not a connection", "SELECT 1"));

            var folder = Path.Combine(new ApplicationInfo(typeof(ApplicationInfo).Assembly).GetApplicationInAppDataPath(), "Rollback");
            Directory.CreateDirectory(folder);
            connections.SwitchConnection("Rollback");
            Recordset.ExecuteNonQuery(connections.Connection, "DROP TABLE IF EXISTS T; CREATE TABLE T (A INTEGER UNIQUE)");
            // A failing statement rolls back the whole batch.
            Assert.ThrowsAny<Exception>(() => Recordset.ExecuteNonQuery(connections.Connection, "INSERT INTO T VALUES (1); INSERT INTO T VALUES (1)"));
            Assert.Equal(0, Recordset.ReadDataTable(connections.Connection, "SELECT * FROM T").Rows.Count);
            connections.ClearConnectionInfo();
        }
    }
}
