using System;
using System.IO;
using Microsoft.Win32;
using Xunit;

namespace CMTool.Tests
{
    // Each test runs CMTool's Main as the command line does, on the connections kept under HKCU.
    public class CMToolTests : IDisposable
    {
        private const string CopyPath = @"Software\CMToolTests";

        public CMToolTests()
        {
            Run("DeleteAllConnections");
        }

        public void Dispose()
        {
            Run("DeleteAllConnections");
            Registry.CurrentUser.DeleteSubKeyTree(CopyPath, false);
        }

        private static string Run(params string[] args)
        {
            StringWriter output = new StringWriter();
            Console.SetOut(output);
            Console.SetIn(new StringReader(Environment.NewLine));
            CMTool.Main(args);
            return output.ToString();
        }

        [Fact]
        public void Usage_IsShownWithoutACommand()
        {
            Assert.StartsWith("CMTool <CreateConnection", Run());
            Assert.Contains("Unknown Command", Run("Frob"));
        }

        [Fact]
        public void CreateConnection_IsListedWithItsConnectionString()
        {
            Assert.Contains("Connection Created", Run("CreateConnection", "-C", "Prod", "-S", "dbhost", "-d", "Costs", "-U", "admin", "-P", "secret", "-p"));
            Assert.Contains("Connection Created", Run("CreateConnection", "-C", "Win", "-S", "dbhost2", "-d", "Est", "-E"));

            string list = Run("ListConnections");
            Assert.Contains("Connection String:Provider=SQLOLEDB.1;User ID=admin;Password=secret;Persist Security Info=True;Initial Catalog=Costs;Data Source=dbhost", list);
            Assert.Contains("Connection String:Provider=SQLOLEDB.1;Integrated Security=SSPI;Persist Security Info=False;Initial Catalog=Est;Data Source=dbhost2", list);
        }

        [Fact]
        public void CreateConnection_RefusesWhatItCannotSave()
        {
            // A SQL login needs a user; a password is kept only with -p; a name is taken once.
            Assert.Contains("UserName is illegal or blank.", Run("CreateConnection", "-C", "A", "-S", "s", "-d", "d"));
            Run("CreateConnection", "-C", "A", "-S", "s", "-d", "d", "-U", "u", "-P", "pw");
            Assert.DoesNotContain("pw", Run("ListConnections"));
            Assert.Contains("Connection 'A' already exists.", Run("CreateConnection", "-C", "A", "-S", "s", "-d", "d", "-E"));
            // A switch that takes a value must get one, and an unknown switch is refused.
            Assert.Contains("Switch -S needs a value (InstanceName)", Run("CreateConnection", "-C", "B", "-S"));
            Assert.Contains("Invalid switch -x", Run("CreateConnection", "-C", "B", "-x", "1", "-E"));
            Assert.Contains("Connection does not Exists", Run("Exists", "-C", "B"));
        }

        [Fact]
        public void ExistsDefaultAndDelete_FollowTheSavedConnections()
        {
            Run("CreateConnection", "-C", "Prod", "-S", "s", "-d", "d", "-E");
            Assert.Contains("Connection Exists", Run("Exists", "-C", "Prod"));

            Assert.Contains("Connection 'Nope' does not exist.", Run("SetDefaultName", "-C", "Nope"));
            Run("SetDefaultName", "-C", "Prod");
            Assert.Equal("Prod", Run("GetDefaultName").Trim());

            Run("DeleteConnection", "-C", "Prod");
            Assert.Contains("Connection does not Exists", Run("Exists", "-C", "Prod"));
            Assert.Contains("Connection 'Prod' does not exist.", Run("DeleteConnection", "-C", "Prod"));
        }

        [Fact]
        public void DeleteAllConnections_RemovesEveryConnection()
        {
            Run("CreateConnection", "-C", "One", "-S", "s", "-d", "d", "-E");
            Run("CreateConnection", "-C", "Two", "-S", "s", "-d", "d", "-E");
            Run("DeleteAllConnections");
            Assert.Equal("", Run("ListConnections"));
        }

        [Fact]
        public void LogOption_WritesTheOutputToTheFile()
        {
            string logFile = Path.GetTempFileName();
            Run("CreateConnection", "-C", "Logged", "-S", "s", "-d", "d", "-E", "-o", logFile);
            Assert.Contains("Connection Created", File.ReadAllText(logFile));
            File.Delete(logFile);
        }

        [Fact]
        public void CopyAndDeleteRegistryKey_WorkOnTheCurrentUserTree()
        {
            using (RegistryKey source = Registry.CurrentUser.CreateSubKey(CopyPath + @"\Source\Child"))
                source.SetValue("Value", "copied");

            Run("CopyRegistryKey", "-r", "CurrentUser", "-s", @"\" + CopyPath + @"\Source", "-R", "CurrentUser", "-D", CopyPath + @"\Dest");
            using (RegistryKey copy = Registry.CurrentUser.OpenSubKey(CopyPath + @"\Dest\Child"))
                Assert.Equal("copied", copy.GetValue("Value"));

            Run("DeleteRegistryKey", "-r", "CurrentUser", "-s", CopyPath + @"\Dest");
            Assert.Null(Registry.CurrentUser.OpenSubKey(CopyPath + @"\Dest"));
        }

        [Fact]
        public void RegistryCommands_RefuseLocalMachineAndMissingPaths()
        {
            Assert.Contains("LocalMachine no longer supported.", Run("CopyRegistryKey", "-r", "LocalMachine", "-s", "x", "-R", "CurrentUser", "-D", "y"));
            Assert.Contains("LocalMachine no longer supported.", Run("DeleteRegistryKey", "-r", "LocalMachine", "-s", "x"));
            Assert.Contains("Destination Registry Key Path is null or blank.", Run("CopyRegistryKey", "-r", "CurrentUser", "-s", "x", "-R", "CurrentUser"));
        }
    }
}
