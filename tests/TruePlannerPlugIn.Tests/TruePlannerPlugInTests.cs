using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Linq;
using ComponentPlugIn;
using ModelCenterHost;
using TruePlannerPlugIn;
using Xunit;

/// <summary>The cost tool's ModelCenter plug-in in the example host, over the cost tool's stand-in.</summary>
public class TruePlannerPlugInTests
{
    const string PlugInClass = "TruePlannerPlugIn.LANVEMEXPlugIn, TruePlannerPlugIn16SR4";
    readonly string _dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "tpplugin-" + Guid.NewGuid())).FullName;

    string Project()
    {
        string path = Path.Combine(_dir, "Radar.xml");
        File.WriteAllText(path, "<Project Name=\"Radar\" Owner=\"me\"><CostObject Name=\"System\" Level=\"1\" Definition=\"Assembly\"/>"
            + "<CostObject Name=\"Antenna\" Level=\"2\" Definition=\"Hardware\" EstimatedCost=\"1200\"><Input Name=\"Weight\" DataType=\"Number\" Unit=\"lb\" Value=\"10\"/><Input Name=\"Material\" DataType=\"Text\" Value=\"Steel\"/></CostObject>"
            + "<CostObject Name=\"Feed\" Level=\"2\" Definition=\"Hardware\" EstimatedCost=\"300\"/></Project>");
        return path;
    }

    static string Setup(string project, string output = "System::EstimatedCost")
    {
        return new XElement("TruePlannerPlugIn", new XAttribute("Server", ""), new XAttribute("Project", project), new XAttribute("Owner", ""), new XAttribute("VariableStructure", "FLAT"),
            new XElement("Variables",
                new XElement("Variable", new XAttribute("Name", "Antenna.Inputs.Weight_1"), new XAttribute("LANVEMEXState", "input"), new XAttribute("LANVEMEXType", "double"), new XAttribute("UserData", "System.Antenna:Input:Weight"), new XAttribute("DefaultValue", "10")),
                new XElement("Variable", new XAttribute("Name", "Antenna.Outputs.Weight_1"), new XAttribute("LANVEMEXState", "output"), new XAttribute("LANVEMEXType", "double"), new XAttribute("UserData", "System.Antenna::Weight")),
                new XElement("Variable", new XAttribute("Name", "System.Outputs.Cost_0"), new XAttribute("LANVEMEXState", "output"), new XAttribute("LANVEMEXType", "double"), new XAttribute("UserData", output)))).ToString();
    }

    IComponentPlugIn PlugIn(string setup, out ModelCenterApplication app)
    {
        app = new ModelCenterApplication(new Form().Handle, _dir, "Model");
        IComponentPlugIn plugIn = Program.CreatePlugIn(PlugInClass, app);
        plugIn.fromString(setup);
        return plugIn;
    }

    [Fact]
    public void RunSendsTheInputsToTheProjectRunsAnIterationAndWritesTheOutputsBack()
    {
        ModelCenterApplication app;
        IComponentPlugIn plugIn = PlugIn(Setup(Project()), out app);
        app.Component.Variable("Antenna.Inputs.Weight_1").SetByUser("25");

        plugIn.run();

        Assert.Equal("25", app.Component.Variable("Antenna.Outputs.Weight_1").Value);
        Assert.Equal("1500", app.Component.Variable("System.Outputs.Cost_0").Value);
    }

    [Fact]
    public void ATextInputWithMarkupCharactersReachesTheProjectAndStaysAsTheUserSetItOverRuns()
    {
        const string text = "Carbon & fibre <3>";
        ModelCenterApplication app;
        IComponentPlugIn plugIn = PlugIn(new XElement("TruePlannerPlugIn", new XAttribute("Server", ""), new XAttribute("Project", Project()), new XAttribute("Owner", ""), new XAttribute("VariableStructure", "FLAT"),
            new XElement("Variables",
                new XElement("Variable", new XAttribute("Name", "Antenna.Inputs.Material_1"), new XAttribute("LANVEMEXState", "input"), new XAttribute("LANVEMEXType", "string"), new XAttribute("UserData", "System.Antenna:Input:Material")),
                new XElement("Variable", new XAttribute("Name", "Antenna.Outputs.Material_1"), new XAttribute("LANVEMEXState", "output"), new XAttribute("LANVEMEXType", "string"), new XAttribute("UserData", "System.Antenna::Material")))).ToString(), out app);
        app.Component.Variable("Antenna.Inputs.Material_1").SetByUser(text);

        plugIn.run();
        plugIn.run();

        Assert.Equal(text, app.Component.Variable("Antenna.Inputs.Material_1").Value);
        Assert.Equal(text, app.Component.Variable("Antenna.Outputs.Material_1").Value);
        Assert.Equal(text, (string)XElement.Parse(plugIn.toString()).Descendants("Variable").First().Attribute("VariableValue"));
    }

    [Fact]
    public void TheSettingsRoundTripWithTheVariablesAndTheirValues()
    {
        ModelCenterApplication app;
        IComponentPlugIn plugIn = PlugIn(Setup(Project()), out app);
        app.Component.Variable("Antenna.Inputs.Weight_1").SetByUser("25");
        string saved = plugIn.toString();

        ModelCenterApplication restoredApp;
        IComponentPlugIn restored = PlugIn(saved, out restoredApp);

        Assert.Equal(saved, restored.toString());
        Assert.Equal(new[] { "Antenna.Inputs.Weight_1", "Antenna.Outputs.Weight_1", "System.Outputs.Cost_0" }, restoredApp.Component.Variables.Keys.OrderBy(k => k));
        Assert.Contains("VariableValue=\"25\"", saved);
    }

    [Fact]
    public void AnOldWorkbooksPasswordIsNotSavedAgain()
    {
        XElement setup = XElement.Parse(Setup(Project()));
        setup.Add(new XAttribute("User", "ann"), new XAttribute("Password", "Tiger42"));
        ModelCenterApplication app;
        IComponentPlugIn plugIn = PlugIn(setup.ToString(), out app);

        XElement saved = XElement.Parse(plugIn.toString());

        Assert.Equal("ann", (string)saved.Attribute("User"));
        Assert.Equal("", (string)saved.Attribute("Password"));
    }

    [Fact]
    public void AMissingProjectFileFailsTheRun()
    {
        ModelCenterApplication app;
        IComponentPlugIn plugIn = PlugIn(Setup(Path.Combine(_dir, "none.xml")), out app);

        Exception e = Assert.Throws<Exception>(() => plugIn.run());

        Assert.Equal("Cannot execute TruePlanner project.\nTruePlanner Reason: Project file doesn't exist: " + Path.Combine(_dir, "none.xml"), e.Message);
    }

    [Fact]
    public void AnOutputTheProjectLacksFailsTheRunNamingTheVariable()
    {
        ModelCenterApplication app;
        IComponentPlugIn plugIn = PlugIn(Setup(Project(), "System::Mass"), out app);

        Exception e = Assert.Throws<Exception>(() => plugIn.run());

        Assert.Equal("Cannot execute TruePlanner project.\nTruePlanner Reason: Not found: Cost_0", e.Message);
    }

    [Fact]
    public void TheWizardPicksAProjectOnAConnectionAndTheVariableLayout()
    {
        Project();
        TruePlanningApi_16_4.ApplicationClass.ProjectFolder = _dir;
        var settings = new LANVEMEXPlugInSettings();
        settings.Login.ConnectionName = "(local)";
        settings.ProjectRecord.ProjectName = "Radar";
        settings.ProjectRecord.Owner = "me";
        using (var wizard = new ImportWizardForm(settings, new TruePlanner(), Step.SOURCE))
        {
            wizard.next();
            wizard.next();
            wizard.next();

            Assert.Equal(DialogResult.OK, wizard.DialogResult);
            Assert.Equal("(local)", wizard.Login.ConnectionName);
            Assert.Equal("Radar", wizard.ProjectRecord.ProjectName);
            Assert.Equal("me", wizard.ProjectRecord.Owner);
        }
    }

    [Fact]
    public void TheWizardRefusesAProjectFileThatDoesNotExist()
    {
        var settings = new LANVEMEXPlugInSettings();
        settings.ProjectRecord.ProjectName = Path.Combine(_dir, "none.xml");
        using (var wizard = new ImportWizardForm(settings, new TruePlanner(), Step.SOURCE))
            Assert.Throws<Exception>(() => wizard.next());
    }

    [Fact]
    public void ShowOpensTheSetupFormWithTheComponentsVariables()
    {
        System.Threading.SynchronizationContext.SetSynchronizationContext(new WindowsFormsSynchronizationContext());
        ModelCenterApplication app;
        IComponentPlugIn plugIn = PlugIn(Setup(Project()), out app);

        Assert.False(plugIn.show());

        LANVEMEXPlugInForm form = Application.OpenForms.OfType<LANVEMEXPlugInForm>().Single();
        Application.DoEvents();
        Assert.Equal(Path.Combine(_dir, "Radar.xml"), form.Controls.Find("textBoxProject", true).Single().Text);
        form.Close();
    }

    static void Click(Form form, string button) => ((Button)form.Controls.Find(button, true).Single()).PerformClick();

    [Fact]
    public void TheVariableSelectionTicksAllVariablesOfTheProjectAndTheRunReturnsTheNewOutputs()
    {
        System.Threading.SynchronizationContext.SetSynchronizationContext(new WindowsFormsSynchronizationContext());
        ModelCenterApplication app;
        IComponentPlugIn plugIn = PlugIn(Setup(Project()), out app);
        plugIn.show();
        LANVEMEXPlugInForm form = Application.OpenForms.OfType<LANVEMEXPlugInForm>().Single();
        EventHandler pick = null;
        pick = (s, e) =>
        {
            PBSVariablesForm pbs = Application.OpenForms.OfType<PBSVariablesForm>().SingleOrDefault();
            if (pbs == null || !pbs.Visible) return;
            Application.Idle -= pick;
            // The user ticks the grid's first row, the project total, then unselects and selects all.
            var grid = (DataGridView)pbs.Controls.Find("dataGridViewVariables", true).Single();
            grid.Focus();
            ((IDataGridViewEditingCell)grid.CurrentCell).EditingCellFormattedValue = true;
            ((IDataGridViewEditingCell)grid.CurrentCell).EditingCellValueChanged = true;
            grid.EndEdit();
            Click(pbs, "unselectAllButton");
            Click(pbs, "selectAllButton");
            Click(pbs, "buttonOK");
        };
        Application.Idle += pick;

        Click(form, "editVariablesButton");
        Click(form, "applyButton");
        form.Close();
        plugIn.run();

        Assert.Equal("1500", app.Component.Variable("System.Outputs.EstimatedCost_1").Value);
        Assert.Equal("1200", app.Component.Variable("System.Outputs.EstimatedCost_2").Value);
        Assert.Equal("300", app.Component.Variable("System.Outputs.EstimatedCost_3").Value);
        Assert.Contains("UserData=\"System.Antenna:Input:Weight\"", plugIn.toString());
    }
}
