using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using EMViewerLib.Domain;
using EMViewerViewModel.ViewModel;
using LaunchPadUtility.XMLSchemaV1_4;
using Xunit;

// TPProject is one shared instance, so the tests run one at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace EMViewerLib.Tests
{
    public class TreeTests
    {
        static Dictionary<string, WbsAttribute> Row(string id, string name)
        {
            return new Dictionary<string, WbsAttribute>
            {
                { "KeyId", new WbsAttribute { Type = typeof(string), Value = id } },
                { "Name", new WbsAttribute { Type = typeof(string), Value = name } },
                { "Phase(Text)", new WbsAttribute { Type = typeof(string), Value = "A" } },
            };
        }

        [Fact]
        public void WbsSheetRowsBuildTreeAndDynamicNumbers()
        {
            WbsTreeList list = new WbsTreeList();
            list.FillList(new List<Dictionary<string, WbsAttribute>> { Row("1", "Air"), Row("1.1", "Design"), Row("1.1.1", "Drawings"), Row("1.2", "Build"), Row("2", "Support") }, "Program");
            WbsTreeNode root = new WbsTreeNode(list.eleList.First());
            root.BuildTree(list);

            Assert.Equal(new[] { "1", "2" }, root.GetChildren().Select(c => c.Id));
            WbsTreeBase design = root.GetChildren()[0].GetChildren()[0];
            Assert.Equal("Program.Air.Design.Drawings", root.GetPath(design.GetChildren()[0].UniqueId));
            Assert.Equal("Phase(Text)", design.Attributes.Single().Item1);

            root.GetChildren()[0].AssignDynamicWbsNumber("1");
            Assert.Equal("1.2", root.GetWbsElementByDynamicWbsId("1.2").Id);
            SortedDictionary<int, WbsTreeBase> found = new SortedDictionary<int, WbsTreeBase>();
            root.GetParentAtIndentLevelAndPreviousSiblings(0, root.GetWbsElementByDynamicWbsId("1.2").UniqueId, ref found);
            Assert.Equal(new[] { "1", "1.1", "1.2" }, found.Values.Select(w => w.Id));
        }

        [Fact]
        public void PbsViewModelsShowActivitiesOnlyInMappingTree()
        {
            MapFileTestsSetup.Registry();
            TPProject p = TPProject.Instance;
            p.SetLog(new EMVLogSub());
            p.SetStringMapper(LaunchPadUtility.StringMapperFactory.GetCurrentMapper());
            p.SetAppPath(AppDomain.CurrentDomain.BaseDirectory + Path.DirectorySeparatorChar);
            p.FillPbsAndWbsFromFile(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "Sample.tpmap"));
            Guid development = new Guid("00000000-0000-0000-0000-0000000000c1");

            TPSystemFolderViewModel mapping = new TPSystemFolderViewModel(null, null, new SortedDictionary<string, string>(), null, null, null);
            mapping.FillTree(p.GetPbsTreeBase());
            TPActivityViewModel act = Assert.IsType<TPActivityViewModel>(mapping.GetTreeViewById(development));
            Assert.Equal(new Guid("00000000-0000-0000-0000-0000000000b1"), act.GetParentCOId());
            Assert.Equal(2, act.Children.Count);

            TPSystemFolderViewModel coOnly = new TPSystemFolderViewModel(null, null, false, new SortedDictionary<string, string>(), null, null, null);
            coOnly.FillTree(p.GetPbsTreeBase());
            Assert.Null(coOnly.GetTreeViewById(development));
            coOnly.ExpandCOsOnLaunch();
            Assert.True(coOnly.Children[0].Children[0].IsExpanded);
        }
    }
}
