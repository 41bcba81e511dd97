using System;
using System.Globalization;
using System.IO;
using System.Threading;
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

        [Fact]
        public void SavedMapKeepsDatesAndMonthsUnderAnotherCulture()
        {
            CultureInfo culture = Thread.CurrentThread.CurrentCulture;
            Thread.CurrentThread.CurrentCulture = new CultureInfo("de-DE");
            try
            {
                TPProject p = Open(Path.Combine(Dir, "Data", "Sample.tpmap"));
                PBSTreeResource labor = p.GetPBSAct(Development).myRes.First();
                labor.StartDate = new DateTime(2027, 3, 15);
                labor.EstimatedCostMonths[0] = 250.5;
                string saved = Path.Combine(Path.GetTempPath(), "emv-" + Guid.NewGuid() + ".tpmap");
                p.StoreFullXml(saved);

                labor = Open(saved).GetPBSAct(Development).myRes.First();
                Assert.Equal(new DateTime(2027, 3, 15), labor.StartDate);
                Assert.Equal(250.5, labor.EstimatedCostMonths[0]);
                File.Delete(saved);
            }
            finally
            {
                Thread.CurrentThread.CurrentCulture = culture;
            }
        }

        [Fact]
        public void MapWhoseRootHasNoChildrenOpens()
        {
            string text = File.ReadAllText(Path.Combine(Dir, "Data", "Sample.tpmap"));
            int start = text.IndexOf("<WbsElements>");
            int end = text.LastIndexOf("</WbsElements>") + "</WbsElements>".Length;
            string file = Path.Combine(Path.GetTempPath(), "emv-" + Guid.NewGuid() + ".tpmap");
            File.WriteAllText(file, text.Substring(0, start) + "<WbsElements />" + text.Substring(end));

            Assert.Equal("Wbs", Open(file).GetWbsElementPath(new Guid("00000000-0000-0000-0000-0000000000a0")));
            File.Delete(file);
        }
    }
}
