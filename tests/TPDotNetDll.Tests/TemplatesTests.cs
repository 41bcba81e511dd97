using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Xml;
using Amazon.Runtime;
using TPDotNetDll.Cloud;
using TPDotNetDll.Templates;
using Xunit;

namespace TPDotNetDll.Tests
{
    public class TemplatesTests
    {
        [Fact]
        public void ParsePackageReadsPropertiesImageAndTree()
        {
            string folder = TestEnvironment.NewFolder("parse");
            var template = TemplateGlobals.ParseTemplateFromFile(TemplatePackage.Write(folder, "Budget"));

            Assert.Equal("Budget", template.Name);
            Assert.Equal("Budget.tpprt", template.Value);
            Assert.Equal("Budget Plan", template.Title);
            Assert.Equal("Space;Ground", template.Category);
            Assert.Equal(3, template.Version);
            Assert.Equal("16.0.6068.1", template.AppVersion);
            Assert.Equal("Acme", template.Company);
            Assert.Equal(new Size(8, 8), template.Image.Size);
            Assert.Equal(new[] { "System", "Bus" }, template.CoTreeItems.costObjects.Select(c => c.name));
            Assert.Equal(2, TemplateGlobals.GetFileSize(2048));
            Assert.False(template.HasInvalidCharactors());
        }

        [Fact]
        public void ParsePackageFallsBackToDefaultImageAndProjectXml()
        {
            TestEnvironment.SetClientKey();
            string folder = TestEnvironment.NewFolder("fallback");
            var template = TemplateGlobals.ParseTemplateFromFile(TemplatePackage.Write(folder, "Old", thumbnail: false, jsonTree: false));

            Assert.Equal(new Size(64, 64), template.Image.Size);
            Assert.Equal(new[] { "Sat", @"Sat\Bus", @"Sat\Bus\Panel" }, template.CoTreeItems.costObjects.Select(c => c.descPath));
            Assert.Equal(new[] { 0, 1, 2 }, template.CoTreeItems.costObjects.Select(c => c.level));
            // Without a CustomName, a second top item is not nested under the first one's path.
            var unnamed = new Template();
            unnamed.FillCOTreeFromXMLStream(new StreamReader(new MemoryStream(System.Text.Encoding.UTF8.GetBytes("<Project><System><CostObjects>"
                + "<CostObject><DefinitionName>Assembly</DefinitionName><Name>Bus</Name><CostObjects><CostObject><DefinitionName>Hardware</DefinitionName><Name>Panel</Name></CostObject></CostObjects></CostObject>"
                + "<CostObject><DefinitionName>Assembly</DefinitionName><Name>Mast</Name></CostObject></CostObjects></System></Project>"))));
            Assert.Equal(new[] { "Bus", @"Bus\Panel", "Mast" }, unnamed.CoTreeItems.costObjects.Skip(1).Select(c => c.descPath));

            Assert.Throws<Exception>(() => TemplateGlobals.ParseTemplateFromFile(Path.Combine(folder, "Old.zip")));

            // A package without core properties is logged and gives null.
            string broken = TemplatePackage.Write(folder, "Broken", core: "<other/>");
            Assert.Null(TemplateGlobals.ParseTemplateFromFile(broken));
            string log = Path.Combine(new ApplicationInfo(typeof(ApplicationInfo).Assembly).GetApplicationInAppDataPath(), "templates.log");
            Assert.Contains("Can not open file: " + broken, File.ReadAllText(log));
        }

        [Fact]
        public void TemplateXmlRoundTripsThroughTheIndex()
        {
            var template = new Template { Name = "Budget", Title = "Budget Plan", Version = 3, AppVersion = "16.0.6068.1", Size = 2.5 };
            template.FillCOTreeFromJson(TemplatePackage.CoTreeJson);
            var copy = ReadIndex(WriteIndex(TestEnvironment.NewFolder("xml"), template)).Single();

            Assert.Equal("Budget.tpprt", copy.Value);
            Assert.Equal(new object[] { "Budget Plan", 3, 2.5 }, new object[] { copy.Title, copy.Version, copy.Size });
            Assert.Equal(template.GetCoTreeJson(), copy.GetCoTreeJson());
            Assert.Equal("", new Template().GetCoTreeJson());
            Assert.True(new Template { Title = "a\tb" }.HasInvalidCharactors());
            Assert.Equal("A-B-C", Template.CleanUpNameString(" A–B─C "));
        }

        [Fact]
        public void GetTemplatesKeepsCompatibleVersionsAndCachesTheirImages()
        {
            TestEnvironment.StartS3();
            string folder = TestEnvironment.NewFolder("index");
            using (var image = new Bitmap(5, 5)) image.Save(Path.Combine(TestEnvironment.Bucket, "Budget.png"));
            TemplateGlobals.CloudDrive = new AmazonCloudDrive(new BasicAWSCredentials("key", "secret"), "us-east-1", "ustemplates");

            string index = WriteIndex(folder,
                new Template { Name = "Budget", Version = 3, AppVersion = "16.0.6068.1" },
                new Template { Name = "Future", Version = 1, AppVersion = "16.1.0.0" });
            string cache = Path.Combine(folder, "ImageCache");

            var templates = TemplatesEngine.GetTemplates(index, "16.0.6068.1", cache);
            var budget = Assert.Single(templates);
            Assert.Equal(TemplateGlobals.TEMPLATE_TYPE.ONLINE, budget.Type);
            Assert.True(File.Exists(Path.Combine(cache, "Budget.3.png")));
            Assert.Equal(new Size(5, 5), budget.Image.Size);

            // A cached image of an older version is replaced.
            File.Move(Path.Combine(cache, "Budget.3.png"), Path.Combine(cache, "Budget.2.png"));
            TemplatesEngine.GetTemplates(index, "16.0.6068.1", cache);
            Assert.Equal(new[] { "Budget.3.png" }, Directory.GetFiles(cache).Select(Path.GetFileName));

            Assert.Equal(2, TemplatesEngine.GetTemplates(index, TemplatesEngine.NO_CHECK, cache).Count);
            Assert.Empty(TemplatesEngine.GetTemplates(Path.Combine(folder, "missing.xml"), "16.0.6068.1", cache));
        }

        [Fact]
        public void CloudTemplatesAreListedDownloadedAndOpened()
        {
            TestEnvironment.StartS3();
            string folder = TestEnvironment.NewFolder("cloudtemplates");
            var drive = new AmazonCloudDrive(new BasicAWSCredentials("key", "secret"), "us-east-1", "ustemplates");
            TemplateGlobals.CloudDrive = drive;
            string package = TemplatePackage.Write(folder, "Budget");
            Assert.True(drive.UploadTemplate(TemplateGlobals.ParseTemplateFromFile(package), package));

            var byCategory = TemplatesEngine.ListTemplate(new Selection("ground", ""), false);
            var template = Assert.Single(byCategory);
            Assert.Equal("Budget Plan", template.Title);
            Assert.Equal("Budget.tpprt", template.Value);
            Assert.Equal(TemplateGlobals.TEMPLATE_TYPE.DOWNLOADED, template.Type);
            Assert.Equal(new Size(8, 8), template.Image.Size);
            Assert.Single(TemplatesEngine.ListTemplate(new Selection("", "SATELLITE"), true));
            Assert.Single(TemplatesEngine.ListTemplate(new Selection("", "udg"), true));
            Assert.Empty(TemplatesEngine.ListTemplate(new Selection("", "rocket"), true));
            Assert.Empty(TemplatesEngine.ListTemplate(new Selection("sea", ""), false));

            string dest = Path.Combine(folder, "download", "Budget.tpprt");
            Directory.CreateDirectory(Path.GetDirectoryName(dest));
            Assert.True(TemplatesEngine.DownloadTemplate(template, dest));
            Assert.Equal(dest, template.LocalPath);
            TemplatesEngine.ModifyTemplateForCOTree(dest, ref template);
            Assert.Equal(2, template.CoTreeItems.costObjects.Count);

            TemplateGlobals.TemplatesOnCloud = byCategory;
            Assert.Same(template, TemplateGlobals.GetCloudTemplateByTitle("Budget Plan"));
            Assert.Null(TemplateGlobals.GetCloudTemplateByTitle("budget plan"));
            Assert.True(drive.DeleteTemplate(template));
        }

        private static string WriteIndex(string folder, params Template[] templates)
        {
            string path = Path.Combine(folder, TemplateGlobals.TemplatesIndexFile + TemplateGlobals.TemplatesIndexFileExtension);
            using (var writer = XmlWriter.Create(path))
            {
                writer.WriteStartElement("Templates");
                foreach (var t in templates) t.ToXML(writer);
                writer.WriteEndElement();
            }
            return path;
        }

        private static List<Template> ReadIndex(string path)
        {
            var result = new List<Template>();
            using (var reader = XmlReader.Create(path))
                while (reader.Read())
                    if (reader.NodeType == XmlNodeType.Element && reader.Name == "Template")
                    {
                        var t = new Template();
                        t.FromXML(reader);
                        result.Add(t);
                    }
            return result;
        }
    }
}
