using System;
using System.IO;
using Microsoft.Win32;
using System.Linq;
using EMViewerLib.Domain;
using LaunchPadUtility;
using Xunit;

namespace EMViewerLib.Tests
{
    public partial class MapFileTests
    {
        static readonly string Dir = AppDomain.CurrentDomain.BaseDirectory + Path.DirectorySeparatorChar;
        static readonly Guid Design = new Guid("00000000-0000-0000-0000-0000000000a2");
        static readonly Guid Development = new Guid("00000000-0000-0000-0000-0000000000c1");

        static MapFileTests()
        {
            MapFileTestsSetup.Registry();
        }
    }

    static class MapFileTestsSetup
    {
        /// <summary>The client key the installer writes (Mono keeps HKCU under the home folder).</summary>
        public static void Registry()
        {
            using (RegistryKey key = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(@"Software\PRICE Systems\TruePlanning_16_4"))
            {
                key.SetValue("AppDataPath", Path.GetTempPath());
                key.SetValue("InstallDir", AppDomain.CurrentDomain.BaseDirectory);
                key.SetValue("HelpDir", AppDomain.CurrentDomain.BaseDirectory);
            }
        }
    }

    public partial class MapFileTests
    {
        static TPProject Open(string file)
        {
            TPProject p = TPProject.Instance;
            p.SetLog(new EMVLogSub());
            p.SetStringMapper(StringMapperFactory.GetCurrentMapper());
            p.SetAppPath(Dir);
            p.FillPbsAndWbsFromFile(file);
            return p;
        }

        [Fact]
        public void OpenMapDropActivitySaveAndReopen()
        {
            TPProject p = Open(Path.Combine(Dir, "Data", "Sample.tpmap"));
            Assert.Equal("1.1 Design", p.GetWBSItemFullName("1.1"));
            Assert.Equal("Wbs.Air Vehicle.Design", p.GetWbsElementPath(Design));

            p.RecordDrop(Development, Design, 60, 40, false, 0);
            string saved = Path.Combine(Path.GetTempPath(), "emv-" + Guid.NewGuid() + ".tpmap");
            p.StoreFullXml(saved);

            p = Open(saved);
            PbsTreeWbsAssignmentElement e = p.GetPBSAct(Development).myRes.SelectMany(r => r.AssignmentElements.Values).First(a => a.WbsElementId == Design);
            Assert.Equal("1.1 Design", e.WbsElementName);
            File.Delete(saved);
        }
    }
}
