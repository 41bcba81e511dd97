using EMViewerLib.DAL;
using EMViewerLib.Domain;
using LaunchPadUtility;
using Xunit;

namespace EMViewerLib.Tests
{
    public class LicenceTests
    {
        [Fact]
        public void RefusedLicenceMakesTheCostToolCountAsUnlicensed()
        {
            MapFileTestsSetup.Registry();
            Assert.False(new TPBridge(StringMapperFactory.GetCurrentMapper()).IsTPLicensed());
            TPProject p = TPProject.Instance;
            p.SetLog(new EMVLogSub());
            p.SetStringMapper(StringMapperFactory.GetCurrentMapper());
            Assert.False(p.IsTPLicensed());
        }
    }
}
