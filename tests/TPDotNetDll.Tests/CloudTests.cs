using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using Amazon.Runtime;
using TPDotNetDll.Cloud;
using TPDotNetDll.Templates;
using Xunit;

namespace TPDotNetDll.Tests
{
    public class CloudTests
    {
        private static AmazonCloudDrive NewDrive(string bucket = "ustemplates")
        {
            TestEnvironment.StartS3();
            return new AmazonCloudDrive(new BasicAWSCredentials("key", "secret"), "us-east-1", bucket);
        }

        [Fact]
        public void CloudDriveUploadsListsGetsAndDeletesTemplates()
        {
            var drive = NewDrive();
            string folder = TestEnvironment.NewFolder("cloud");
            string package = TemplatePackage.Write(folder, "Plan");
            var template = TemplateGlobals.ParseTemplateFromFile(package);

            Assert.True(drive.UploadTemplate(template, package));
            Assert.True(File.Exists(Path.Combine(TestEnvironment.Bucket, "Plan.tpprt")));
            Assert.True(File.Exists(Path.Combine(TestEnvironment.Bucket, "Plan.png")));

            var listed = drive.ListBucketObjects(TemplateGlobals.TemplateExtension, TemplateGlobals.ImageExtension).Single(o => o.Name == "Plan");
            Assert.Equal("Plan.tpprt", listed.Path);
            Assert.Equal(new FileInfo(package).Length, listed.FileByteSize);
            Assert.Equal("satellite;bus", listed.GetMetaData("x-amz-meta-keywords"));
            Assert.Equal("", listed.GetMetaData("x-amz-meta-unknown"));
            Assert.Equal(new Size(8, 8), listed.Image.Size);
            Assert.Contains(drive.ListBucketObjects(null, null), o => o.Name == "Plan.png");

            var fromCloud = drive.GetTemplates().Single(t => t.Name == "Plan");
            Assert.Equal(new[] { "Budget Plan", "Costs", "Ann", "Bob", "Acme", "Space;Ground", "A plan" },
                new[] { fromCloud.Title, fromCloud.Subject, fromCloud.Author, fromCloud.Manager, fromCloud.Company, fromCloud.Category, fromCloud.Description });

            string copy = Path.Combine(folder, "copy.tpprt");
            Assert.True(drive.GetFile("Plan.tpprt", copy));
            Assert.Equal(File.ReadAllBytes(package), File.ReadAllBytes(copy));
            Assert.True(drive.GetFiles(new Dictionary<string, string> { { "Plan.png", Path.Combine(folder, "p.png") } }));

            Assert.True(drive.DeleteTemplate(template));
            Assert.False(File.Exists(Path.Combine(TestEnvironment.Bucket, "Plan.tpprt")));
            Assert.False(File.Exists(Path.Combine(TestEnvironment.Bucket, "Plan.png")));

            var file = new UploadFile { Key = "docs/read me.txt", Path = copy, Type = "text/plain" };
            Assert.True(drive.UploadFile(file));
            Assert.True(File.Exists(Path.Combine(TestEnvironment.Bucket, "docs", "read me.txt")));
            Assert.Contains(drive.ListBucketObjects("", null), o => o.Path == "docs/read me.txt");
            Assert.True(drive.DeleteFiles(new List<string> { "docs/read me.txt" }));
            Assert.False(File.Exists(Path.Combine(TestEnvironment.Bucket, "docs", "read me.txt")));
        }

        [Fact]
        public void CloudDriveErrorPathsAndNameRules()
        {
            var drive = NewDrive();
            string folder = TestEnvironment.NewFolder("clouderrors");
            Assert.False(drive.GetFile("missing.tpprt", Path.Combine(folder, "x")));
            Assert.False(drive.GetFiles(new Dictionary<string, string> { { "missing.png", Path.Combine(folder, "y") } }));
            Assert.False(drive.GetFile("", "x"));
            Assert.False(drive.DeleteFiles(new List<string>()));
            Assert.False(drive.UploadTemplate(new Template(), Path.Combine(folder, "none.tpprt")));
            // A template with an empty field still uploads.
            string package = TemplatePackage.Write(folder, "Blank");
            var blank = TemplateGlobals.ParseTemplateFromFile(package);
            blank.Manager = null;
            Assert.True(drive.UploadTemplate(blank, package));
            Assert.True(drive.DeleteTemplate(blank));

            Assert.Equal("Q1_ Plan_2", drive.ReplaceInvalidCharactors("Q1: Plan#2"));
            Assert.False(drive.IsCloudDriveValidCharactors("a/b?"));
            Assert.True(drive.IsCloudDriveValidCharactors("a/b"));

            var other = NewDrive("otherbucket");
            Assert.Equal("Null Amazon config!!!!", Assert.Throws<Exception>(() => other.GetFile("a", "b")).Message);
        }
    }
}
