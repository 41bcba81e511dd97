using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.IO.Pipes;
using System.Linq;
using System.Threading.Tasks;
using TPMidApp;
using TruePlanningXLDAL;
using TruePlanningXLDomain;
using Xunit;

namespace TPMidApp.Tests
{
    public class PipeServerTests
    {
        private const string TPVersion = "TruePlanning_16_4";
        private readonly RegBridge reg = new RegBridge(TPVersion);

        private class Log : ILogManager
        {
            public readonly List<string> Lines = new List<string>();
            public void LogMsg(string msg) { lock (Lines) Lines.Add(msg); }
        }

        private static string CopyProject()
        {
            string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".tpprj");
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Sample.tpprj"), file);
            return file;
        }

        [Fact]
        public void Server_OpensReadsUpdatesCalculatesSavesAndCloses()
        {
            string pipe = "TPMidAppTest" + Guid.NewGuid().ToString("N");
            string project = CopyProject();
            Process server = Process.Start(new ProcessStartInfo(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TPMidApp_16_4.exe"), pipe));
            var log = new Log();
            var client = new TPMidClient(pipe, log);

            Assert.Equal("", client.OpenProject(project, reg, TPVersion));
            List<TPTuple> inputs = client.GetInputData(project, reg, TPVersion)[0];
            Assert.Contains(inputs, t => t.Row == 1 && t.Column == 8 && t.Value.ToString() == "10");
            // Column 0 of the ColumnInfo list "Weight" on the second cost object's row.
            string status = client.UpdateProjectData(reg, new List<TPTuple> { new TPTuple { Row = 1, Column = 0, Value = "25" } }, project + ";Weight", TPVersion);
            Assert.Contains("Success", status);
            client.CalculateProject(project, reg, TPVersion);
            client.SaveProject(reg, TPVersion);
            Assert.Contains("Value=\"25\"", File.ReadAllText(project));
            // A project whose file is gone is saved again under its full path.
            File.Delete(project);
            client.SaveProject(reg, TPVersion);
            Assert.True(File.Exists(project));

            client.StopPipeServer(reg, TPVersion);
            Assert.True(server.WaitForExit(20000));
            Assert.DoesNotContain(log.Lines, l => l.Contains("Starting new TPMidApp"));
            File.Delete(project);
        }

        [Fact]
        public void Client_StartsTheServerWhenNoneAnswers_AndThrowsItsErrors()
        {
            string pipe = Guid.NewGuid().ToString();
            var log = new Log();
            var client = new TPMidClient(pipe, log);

            Exception e = Assert.ThrowsAny<Exception>(() => client.OpenProject(Path.Combine(Path.GetTempPath(), "missing.tpprj"), reg, TPVersion));
            Assert.Contains("missing.tpprj", e.Message);
            Assert.Contains(log.Lines, l => l.Contains("Starting new TPMidApp"));
            // Updates report the server's error as text instead of throwing.
            Assert.Contains("Project Not open", client.UpdateProjectData(reg, new List<TPTuple>(), "x;Weight", TPVersion));
            client.StopPipeServer(reg, TPVersion);
        }

        [Fact]
        public void StreamStrings_CarryLongTextWhole()
        {
            string pipe = "TPMidAppFraming" + Guid.NewGuid().ToString("N");
            string text = string.Concat(Enumerable.Repeat("grid;\u00e9\u20ac", 40000));
            using (var server = new NamedPipeServerStream(pipe, PipeDirection.InOut, 1, PipeTransmissionMode.Byte))
            using (var client = new NamedPipeClientStream(".", pipe, PipeDirection.InOut))
            {
                Task accept = Task.Run(() => server.WaitForConnection());
                client.Connect(5000);
                accept.Wait();
                var ss = new StreamStringServer(server);
                var sc = new StreamStringClient(client);
                Task write = Task.Run(() => ss.WriteString(text));
                Assert.Equal(text, sc.ReadString());
                write.Wait();
                sc.WriteString("CLOSE");
                Assert.Equal("CLOSE", ss.ReadString());
            }
        }
    }
}
