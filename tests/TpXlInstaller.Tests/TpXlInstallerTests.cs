using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Microsoft.Win32;
using Xunit;

namespace TpXlInstaller.Tests
{
    // The machine is set up as one with .NET 4.8, the VSTO runtime and Excel; each test puts back
    // the values it changed.
    public class TpXlInstallerTests : IDisposable
    {
        private const string DotNetKey = @"SOFTWARE\Microsoft\NET Framework Setup\NDP\v4\Full";
        private const string VstoKey = @"SOFTWARE\Microsoft\VSTO Runtime Setup\v4R";
        private const string AddinKey = @"SOFTWARE\Microsoft\Office\Excel\Addins\TruePlanningXLAddin_16_4";
        private readonly List<Action> restore = new List<Action>();
        private readonly string srcDir = Path.Combine(Path.GetTempPath(), "TpXlInstallerSrc");
        private readonly string targetDir = Path.Combine(Path.GetTempPath(), "TpXlInstallerTarget");

        public TpXlInstallerTests()
        {
            SetMachineValue(DotNetKey, "Release", 528040);
            SetMachineValue(VstoKey, "Version", "10.0.60724");
            Registry.CurrentUser.CreateSubKey(@"SOFTWARE\Microsoft\Office\Excel").Dispose();
            Directory.CreateDirectory(Path.Combine(srcDir, "bin"));
            File.WriteAllText(Path.Combine(srcDir, "TruePlanningXLAddin_16_4.vsto"), "manifest");
            File.WriteAllText(Path.Combine(srcDir, "bin", "addin.dll"), "dll");
        }

        public void Dispose()
        {
            restore.ForEach(undo => undo());
            Registry.CurrentUser.DeleteSubKeyTree(AddinKey, false);
            Directory.Delete(srcDir, true);
            if (Directory.Exists(targetDir))
                Directory.Delete(targetDir, true);
        }

        private void SetMachineValue(string path, string name, object value)
        {
            using (RegistryKey key = Registry.LocalMachine.CreateSubKey(path))
            {
                object old = key.GetValue(name);
                restore.Add(() =>
                {
                    using (RegistryKey undo = Registry.LocalMachine.CreateSubKey(path))
                    {
                        if (old == null) undo.DeleteValue(name, false);
                        else undo.SetValue(name, old);
                    }
                });
                key.SetValue(name, value);
            }
        }

        private static string Click(TpXLInstaller form, string button)
        {
            form.Controls.OfType<Button>().Single(b => b.Text == button).PerformClick();
            return Field(form, "textBoxResult").Text;
        }

        private static TextBox Field(TpXLInstaller form, string name)
        {
            return (TextBox)typeof(TpXLInstaller).GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form);
        }

        [Fact]
        public void InstallAndRemove_RegisterTheAddinForExcel()
        {
            TpXLInstaller form = new TpXLInstaller();
            form.Show();
            Field(form, "textBoxSrcDir").Text = srcDir;
            Field(form, "textBoxTargetDir").Text = targetDir;

            Assert.Equal("TruePlanningXL installed successfully", Click(form, "Install"));
            Assert.True(File.Exists(Path.Combine(targetDir, "bin", "addin.dll")));
            using (RegistryKey key = Registry.CurrentUser.OpenSubKey(AddinKey))
            {
                Assert.Equal(3, key.GetValue("LoadBehavior"));
                Assert.Equal("file:///" + targetDir + @"\TruePlanningXLAddin_16_4.vsto|vstolocal", key.GetValue("Manifest"));
                Assert.Equal("TruePlanningXLAddin_16_4", key.GetValue("FriendlyName"));
            }

            Assert.Equal("TruePlanningXL removed successfully", Click(form, "Remove"));
            Assert.Null(Registry.CurrentUser.OpenSubKey(AddinKey));
        }

        [Fact]
        public void Install_StopsWhenARuntimeIsMissingOrOld()
        {
            BusLogic busLogic = new BusLogic();
            busLogic.SetSrcDir(srcDir);
            busLogic.SetTargetDir(targetDir);

            SetMachineValue(VstoKey, "Version", "10.0.40820");
            Assert.Contains("Tools for Office: 40820 is out of date", busLogic.Install(false));
            SetMachineValue(VstoKey, "Version", "unknown");
            Assert.Contains("(VSTO) does not appear to be installed", busLogic.Install(false));
            SetMachineValue(DotNetKey, "Release", 378389);
            Assert.Contains("requires a minimum of .NET 4.5.2", busLogic.Install(false));
            Assert.False(Directory.Exists(targetDir));
            Assert.Null(Registry.CurrentUser.OpenSubKey(AddinKey));
        }

        [Fact]
        public void Install_NeedsASourceFolder()
        {
            BusLogic busLogic = new BusLogic();
            busLogic.SetTargetDir(targetDir);
            Assert.Contains("Please provide a Source Directory", busLogic.Install(true));
            Assert.Null(Registry.CurrentUser.OpenSubKey(AddinKey));
        }
    }
}
