using System.Linq;
using System.Windows.Forms;
using EvroRix;
using Xunit;

namespace EvroRix.Tests
{
    public class StartTests
    {
        [Fact]
        public void StartBuildsTheMainFormWithItsPagesAndKeepsTheLicenceRefusal()
        {
            TestEnvironment.Start();

            Form mainForm = new ApplicationSpace(GlobalDefinitions.ApplicationOwner.EvroRixFixture).GetMainForm();
            Assert.Same(ApplicationSpace.MainForm, mainForm);
            var pages = ApplicationSpace.MainForm.GetKryptonDockableWorkspace().Pages.Select(p => p.UniqueName).ToList();
            Assert.Equal(new[] { "Data", "Distribution Finder", "Dependency Finder", "Curve Finder", "MultiCurve Finder", "Findings" }, pages.Take(6));
            Assert.Contains(ApplicationSpace.MainForm.GetRibbon().Items.Cast<ToolStripItem>(), item => item.Text == "File");

            // The licence stand-in always refuses: the start goes on unlicensed, and File > Open then offers
            // findings files only.
            Assert.False(ApplicationSpace.IsLicensed);
            ApplicationSpace.Workspace.OpenProject();
            Assert.Equal("EvroRix Findings File (*.tpfnd)|*.tpfnd", ApplicationSpace.EvroRixOpenFileDialog.Filter);
            ApplicationSpace.EvroRixOpenFileDialog.DialogResult = DialogResult.Cancel;
        }
    }
}
