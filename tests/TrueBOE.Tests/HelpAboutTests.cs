using TrueBOE.Model;
using Xunit;

namespace TrueBOE.Tests
{
    public class HelpAboutTests
    {
        [Fact]
        public void HelpAndAboutShowTheProgramAndTheRefusedLicence()
        {
            var f = new Fixture();
            // What the Help view opens and the About view shows.
            Assert.EndsWith("#cshid=TrueBOE", Global.ApplicationInfo.GetHelpUrl("TrueBOE"));
            Assert.Equal("TrueBOE", Global.ApplicationInfo.FileVersionInfo.ProductName);
            Assert.Equal(16, Global.ApplicationInfo.FileVersionInfo.ProductMajorPart);
            // The licence stand-in refuses: MainWindow.CheckLicense shows the error and the title says viewer mode.
            Assert.False(Global.LicenseInfo.IsLicensed);
            Assert.False(string.IsNullOrEmpty(Global.LicenseInfo.ErrorMessage));
            Assert.EndsWith("(Viewer Mode)", f.DataEngine.GetApplicationTitle());
        }

        [Fact]
        public void UnlicensedDataEngineHoldsNoProject()
        {
            new Fixture();
            // Straight from the constructor, as the program makes it without a licence.
            var engine = new DataEngine(new ReportDataSource(), new ReportConfiguration(), null);
            Assert.Null(engine.ReportDataSource);
            engine.Close();
        }
    }
}
