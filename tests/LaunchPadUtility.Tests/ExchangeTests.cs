using System;
using System.Collections.Generic;
using System.IO;
using LaunchPadUtility;
using Xunit;

namespace LaunchPadUtility.Tests
{
    public class ExchangeTests
    {
        [Fact]
        public void ZipHandler_PacksAndUnpacksATpqdv()
        {
            string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString());
            Directory.CreateDirectory(dir);
            string a = Path.Combine(dir, "a.xlsx"), b = Path.Combine(dir, "b.tpmap");
            File.WriteAllText(a, "sheet");
            File.WriteAllText(b, "map");

            IZipHandler zip = ZipHandlerFactory.GetZipHandler(ZipHandlerFactory.HandlerType.DotNetZip);
            zip.CompressFiles(new List<string> { a, b, Path.Combine(dir, "missing.txt") }, dir, "x.tpqdv");

            string outDir = Path.Combine(dir, "out");
            Assert.Equal(new[] { "a.xlsx", "b.tpmap" }, zip.ExtractFiles(dir + Path.DirectorySeparatorChar, "x.tpqdv", outDir));
            Assert.Equal("map", File.ReadAllText(Path.Combine(outDir, "b.tpmap")));
            // Extracting again over the same files fails rather than overwriting them.
            Assert.ThrowsAny<IOException>(() => zip.ExtractFiles(dir + Path.DirectorySeparatorChar, "x.tpqdv", outDir));
            Assert.Null(ZipHandlerFactory.GetZipHandler(ZipHandlerFactory.HandlerType.Test));
        }

        [Fact]
        public void WbsElement_GivesCsvAndQdvRows()
        {
            var e = new WBSElement { Id = "1.2", Name = " Frame ", UniqueId = new Guid("11111111-1111-1111-1111-111111111111") };
            Assert.Equal("\"1.2\",\"Frame\",\"11111111-1111-1111-1111-111111111111\",\"0\",\"0\",\"0\",\"0\"", e.DumpCSVData());
            Assert.Equal(new[] { "1.2", "Frame", "11111111-1111-1111-1111-111111111111" }, e.GetQdvData());
        }

        [Fact]
        public void AddQuotes_AddsOnlyTheMissingQuotes()
        {
            Assert.Equal("\"a b\"", Utility.AddQuotes("a b"));
            Assert.Equal("\"a b\"", Utility.AddQuotes("\"a b"));
            Assert.Equal("\"a b\"", Utility.AddQuotes("\"a b\""));
        }
    }
}
