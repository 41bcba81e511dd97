using System;
using System.Data;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using EvroRix;
using Microsoft.Win32;
using Xunit;

namespace EvroRix.Tests
{
    public class DialogTests
    {
        /// <summary>Puts a script of that name in folder that writes its arguments to &lt;name&gt;.args.</summary>
        private static string WriteTool(string folder, string name)
        {
            string tool = Path.Combine(folder, name);
            File.WriteAllText(tool, "#!/bin/sh\necho \"$@\" > \"" + tool + ".args\"\n");
            Process.Start("chmod", "+x \"" + tool + "\"").WaitForExit();
            return tool + ".args";
        }

        private static void Click(Form form, string handler)
        {
            form.GetType().GetMethod(handler, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(form, new object[] { null, null });
        }

        [Fact]
        public void LicenseDetailsStartsTheLicenceToolFromTheInstallFolder()
        {
            TestEnvironment.Start();
            string args = WriteTool(ApplicationSpace.ApplicationInfo.InstallDir, "LicenseClientTool.exe");

            Click(new AboutForm(), "aboutLicenseDetailsBtn_Click");
            Assert.Equal("-d", File.ReadAllText(args).Trim());

            // 029, 030 and 033 start it through 024's RunShell in the same way.
            File.Delete(args);
            TPDotNetDll.Utility.RunShell(ApplicationSpace.ApplicationInfo.InstallDir, "LicenseClientTool.exe", true, false, "-d");
            Assert.Equal("-d", File.ReadAllText(args).Trim());
        }

        [Fact]
        public void SaveDataSetWritesTheFileAndHandsItToTheCostTool()
        {
            JobTests.ImportParts();
            string file = Path.Combine(TestEnvironment.NewFolder("savedataset"), "parts.tpds");
            string installDir = TestEnvironment.NewFolder("install");
            string args = WriteTool(installDir, "TPTool.exe");
            SaveDataSetForm form = ApplicationSpace.SaveDataSetForm;
            form.ShowDialog();
            form.Controls.Find("kryptonTextBoxFile", true)[0].Text = file;
            form.Controls.Find("kryptonTextBoxTag", true)[0].Text = "Hardware";
            Click(form, "kryptonButtonAdd_Click");

            using (var key = Registry.CurrentUser.CreateSubKey(@"Software\TorsaNo\TruePlanning_16_4")) key.SetValue("InstallDir", installDir);
            try { Click(form, "kryptonButtonOK_Click"); }
            finally { using (var key = Registry.CurrentUser.CreateSubKey(@"Software\TorsaNo\TruePlanning_16_4")) key.DeleteValue("InstallDir"); }

            Assert.Equal("AddDataSet -f " + file, File.ReadAllText(args).Trim());
            var info = new DataTable();
            using (var connection = new System.Data.SQLite.SQLiteConnection("DataSource = " + file))
            using (var adapter = new System.Data.SQLite.SQLiteDataAdapter("SELECT * FROM DataSetInfo", connection)) adapter.Fill(info);
            Assert.Equal("{\"Keywords\":[\"Hardware\"]}", info.Rows[0]["Tags"]);
        }

        [Fact]
        public void ResavingADataSetKeepsTheOldFileWhenTheSaveFails()
        {
            JobTests.ImportParts();
            string file = Path.Combine(TestEnvironment.NewFolder("resavedataset"), "parts.tpds");
            // Saved first without the cost tool; the second save, with one more tag, asks for the cost tool, which isn't installed.
            // OK closes the form, which is never shown here, so each save has a form of its own.
            foreach (string tag in new[] { "Hardware", "Software" })
            {
                var form = new SaveDataSetForm();
                form.ShowDialog();
                form.Controls.Find("kryptonTextBoxFile", true)[0].Text = file;
                form.Controls.Find("kryptonTextBoxTag", true)[0].Text = tag;
                Click(form, "kryptonButtonAdd_Click");
                ((CheckBox)form.Controls.Find("kryptonCheckBoxAddToTruePlanningDB", true)[0]).Checked = tag == "Software";
                Click(form, "kryptonButtonOK_Click");
            }

            Assert.Equal("Can't find 'InstallDir' in registry.", ApplicationSpace.EvroRixMessageBox.Text);
            var info = new DataTable();
            using (var connection = new System.Data.SQLite.SQLiteConnection("DataSource = " + file))
            using (var adapter = new System.Data.SQLite.SQLiteDataAdapter("SELECT * FROM DataSetInfo", connection)) adapter.Fill(info);
            Assert.Equal("{\"Keywords\":[\"Hardware\"]}", info.Rows[0]["Tags"]);
        }
    }
}
