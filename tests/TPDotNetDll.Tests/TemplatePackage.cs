using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.IO.Compression;
using System.Text;

namespace TPDotNetDll.Tests
{
    /// <summary>Writes a .tpprt template package: docProps/core.xml and app.xml, an optional thumbnail, and a JSON or XML item tree.</summary>
    internal static class TemplatePackage
    {
        public const string CoTreeJson = "{\"costObjects\":[{\"order\":1,\"level\":0,\"name\":\"System\",\"defName\":\"System Folder\",\"descPath\":\"System\"},"
            + "{\"order\":2,\"level\":1,\"name\":\"Bus\",\"defName\":\"Hardware\",\"descPath\":\"System\\\\Bus\"}]}";

        public const string ProjectXml = "<Project><CustomName>Sat</CustomName><System><CostObjects><CostObject><DefinitionName>Assembly</DefinitionName><Name>Bus</Name>"
            + "<CostObjects><CostObject><DefinitionName>Hardware</DefinitionName><Name>Panel</Name></CostObject></CostObjects></CostObject></CostObjects></System></Project>";

        public static string Write(string folder, string name, bool thumbnail = true, bool jsonTree = true, string core = null)
        {
            string path = Path.Combine(folder, name + ".tpprt");
            using (var file = new FileStream(path, FileMode.Create))
            using (var zip = new ZipArchive(file, ZipArchiveMode.Create))
            {
                Add(zip, "docProps/core.xml", core ??
                    "<cp:coreProperties xmlns:cp=\"http://schemas.openxmlformats.org/package/2006/metadata/core-properties\" xmlns:dc=\"http://purl.org/dc/elements/1.1/\">"
                    + "<dc:title> Budget Plan </dc:title><dc:subject>Costs</dc:subject><dc:creator>Ann</dc:creator><cp:category>Space;Ground</cp:category>"
                    + "<cp:keywords>satellite;bus</cp:keywords><dc:description>A plan</dc:description><cp:revision>3</cp:revision></cp:coreProperties>");
                Add(zip, "docProps/app.xml", "<Properties xmlns=\"http://schemas.openxmlformats.org/officeDocument/2006/extended-properties\">"
                    + "<AppVersion>16.0</AppVersion><Manager>Bob</Manager><Company>Acme</Company></Properties>");
                if (thumbnail)
                {
                    using (var image = new Bitmap(8, 8))
                    using (var stream = zip.CreateEntry("docProps/Thumbnail.png").Open())
                        image.Save(stream, ImageFormat.Png);
                }
                if (jsonTree) Add(zip, "ProjectCOTree.json", CoTreeJson);
                else Add(zip, "XMLProject.xml", ProjectXml);
            }
            return path;
        }

        private static void Add(ZipArchive zip, string entry, string text)
        {
            using (var stream = zip.CreateEntry(entry).Open())
            {
                var bytes = Encoding.UTF8.GetBytes(text);
                stream.Write(bytes, 0, bytes.Length);
            }
        }
    }
}
