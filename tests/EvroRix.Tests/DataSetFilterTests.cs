using System;
using System.IO;
using System.Linq;
using EvroRix;
using Xunit;

namespace EvroRix.Tests
{
    public class DataSetFilterTests
    {
        [Fact]
        public void DataSetReopensWithAFindingMadeUnderAOneSidedNumberFilter()
        {
            JobTests.ImportParts();
            Workspace workspace = ApplicationSpace.Workspace;
            var weight = new GlobalDefinitions.ParentItem { Name = "Weight", ValueType = workspace.DataTypes.ShortNameToValueTypeDict["Mass"] };
            workspace.TreeViewFilterConditions.Conditions.Add(weight, new GlobalDefinitions.ChildItem { Min = 15 });
            ((PlainSearch)ApplicationSpace.SearchUserControl).DoSearch();
            JobTests.CreateMeanFinding("Weight");
            var info = new DataSetDBInfo();
            info.DataSetId = Guid.NewGuid();
            info.Name = "parts";
            info.Version = ApplicationSpace.ApplicationInfo.GetVersion();
            info.TimeStamp = DateTime.UtcNow;
            info.ConnectionString = "DataSource = " + Path.Combine(TestEnvironment.NewFolder("filtereddataset"), "parts.tpds");
            workspace.SaveDataSetToDatabase(info, workspace.DataGridDataTable, workspace.ProjectFindings, workspace.Categories, false);
            workspace.TreeViewFilterConditions.SetDefault();

            workspace.CloseProject(GlobalDefinitions.MessageBoxActionEnum.SaveAndCloseProject);
            ApplicationSpace.EvroRixMessageBox.No();
            workspace.OpenProjectFile(info.FullPath);
            Finding finding = workspace.ProjectFindings.Single();
            Assert.Equal(30.0, finding.FindingContents.Values.Cast<FindingContent>().Single().Value);
            GlobalDefinitions.ChildItem condition = finding.FilterConditions.Conditions.Single(c => c.Key.Name == "Weight").Value;
            Assert.Equal(15.0, condition.Min);
            Assert.Null(condition.Max);
        }
    }
}
