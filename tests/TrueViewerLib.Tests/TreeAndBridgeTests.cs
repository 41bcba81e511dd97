using System;
using System.Collections.Generic;
using System.IO;
using System.Threading;
using Microsoft.Win32;
using System.Linq;
using TrueViewerViewModels;
using Xunit;

namespace TrueViewerLib.Tests
{
    public class TreeAndBridgeTests
    {
        [Fact]
        public void TreeNestsByIndentAndClimbsBackOnAShallowerRow()
        {
            // Indents 0,1,2,3,4,5,1,2: "6" is a sibling of "1" under the root, and "7" its child.
            var vm = new PbsTreeViewModel();
            vm.FillWithTestData(0, 8);
            var children = vm.Children.Cast<PbsTreeViewModel>().ToList();
            Assert.Equal(new[] { "1", "6" }, children.Select(c => c.Name));
            Assert.Equal("2", ((PbsTreeViewModel)Assert.Single(children[0].Children)).Name);
            Assert.Equal("7", ((PbsTreeViewModel)Assert.Single(children[1].Children)).Name);
        }

        [Fact]
        public void OpenInTheCostToolStartsItFromItsInstallFolderWithTheProject()
        {
            // The cost tool's place: a script named TruePlanner.exe that notes its folder and argument.
            string install = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(install);
            string tool = Path.Combine(install, "TruePlanner.exe");
            File.WriteAllText(tool, "#!/bin/sh\npwd > launched.txt\necho \"$1\" >> launched.txt\n");
            System.Diagnostics.Process.Start("chmod", "+x \"" + tool + "\"").WaitForExit();
            Environment.SetEnvironmentVariable("PATH", install + Path.PathSeparator + Environment.GetEnvironmentVariable("PATH"));
            Registry.CurrentUser.CreateSubKey(@"Software\PRICE Systems\TruePlanning_16_4").SetValue("InstallDir", install);

            string file = Path.Combine(install, "My Radar.tpprj");
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "Radar.tpprj"), file);
            var eng = new TestEngine();
            eng.OpenProject(new List<string> { file }, new List<List<int>> { new List<int>() });
            eng.Trees[0].LaunchTP();

            string launched = Path.Combine(install, "launched.txt");
            for (int i = 0; i < 100 && !(File.Exists(launched) && File.ReadAllLines(launched).Length == 2); i++) Thread.Sleep(100);
            Assert.Equal(new[] { install, file }, File.ReadAllLines(launched));
        }

        [Fact]
        public void CommandProcessorReadsInputsAndRejectsUnknownCommands()
        {
            string file = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".tpprj");
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "Radar.tpprj"), file);
            var bridge = new TPBridge();

            string inputs = bridge.ProcessCommand(JsonTools.GenerateSimpleJsonCmdString("GetInputData", file));
            Assert.Contains("Aluminium", inputs);
            Assert.Contains("Invalid or no command", bridge.ProcessCommand(JsonTools.GenerateSimpleJsonCmdString("Explode", file)));
        }
    }
}
