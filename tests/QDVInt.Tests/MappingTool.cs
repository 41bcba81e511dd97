using System;
using System.Diagnostics;
using System.IO;
using EMViewerLib.Domain;
using LaunchPadUtility;

/// <summary>
/// The mapping tool's engine (034) in a program folder, with the client key the cost tool's installer writes,
/// holding the mapping of Sample.tpmap. Linked into the test projects of the programs it starts.
/// </summary>
static class MappingTool
{
    public static TPProject Start(string folder)
    {
        var v = FileVersionInfo.GetVersionInfo(typeof(TPDotNetDll.ApplicationInfo).Assembly.Location);
        using (var key = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(@"Software\PRICE Systems\TruePlanning_" + v.FileMajorPart + "_" + v.FileMinorPart))
            foreach (string name in new[] { "AppDataPath", "InstallDir", "HelpDir" })
                key.SetValue(name, Path.GetTempPath());
        TPProject p = TPProject.Instance;
        p.SetLog(new EMVLogSub());
        p.SetStringMapper(StringMapperFactory.GetCurrentMapper());
        p.SetAppPath(folder);
        p.FillPbsAndWbsFromFile(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Sample.tpmap"));
        return p;
    }
}
