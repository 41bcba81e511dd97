using System;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using CostObjectClass = TruePlanningApi_16_4.CostObjectClass;
using ItemClass = TruePlanningApi_16_4.ItemClass;
using TruePlannerHost;
using Xunit;

public class TurnOffRiskInputsTests
{
    const string Title = "Turn Off Uncertainty Inputs";

    /// <summary>The client with Radar.xml open, the add-in loaded and the named cost object selected.</summary>
    static ClientApplication Client(string selected)
    {
        string path = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".xml");
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Radar.xml"), path);
        var client = new ClientApplication();
        client.OpenProject(path);
        client.LoadAddIns(typeof(TurnOffRiskInputs.TurnOffRiskInputs).Assembly.Location);
        client.Project.SelectedCostObject = client.Project.CostObjects.Cast<CostObjectClass>().FirstOrDefault(c => c.Name == selected);
        return client;
    }

    /// <summary>Runs the command, ticks the scope (if any) and presses OK, answering each message box.</summary>
    static Form RunDialog(ClientApplication client, string radioButton, DialogResult answer, Action<string> messages = null)
    {
        client.Run(Title);
        Form form = Application.OpenForms.Cast<Form>().Last(f => f.Text == Title);
        if (radioButton != null) ((RadioButton)form.Controls.Find(radioButton, true)[0]).Checked = true;
        var timer = new Timer { Interval = 100 };
        timer.Tick += (s, e) =>
        {
            Form box = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.GetType().Name.Contains("MessageBox"));
            if (box == null) return;
            messages?.Invoke(box.Text);
            box.DialogResult = answer;
        };
        timer.Start();
        ((Button)form.Controls.Find("buttonOK", true)[0]).PerformClick();
        timer.Stop();
        return form;
    }

    static string[] RiskOff(ClientApplication client) =>
        client.Project.CostObjects.Cast<CostObjectClass>()
            .SelectMany(c => c.Inputs.Cast<ItemClass>().Where(i => i.IsRiskInput && !i.ApplyRisk).Select(i => c.Name + "/" + i.Name)).ToArray();

    [Theory]
    [InlineData("radioButtonProject", "Antenna/Weight,Antenna/Manufacturing Complexity,Reflector/Weight,Receiver/Weight")]
    [InlineData("radioButtonCostObjects", "Antenna/Weight,Antenna/Manufacturing Complexity,Reflector/Weight")]
    [InlineData("radioButtonCostObject", "Antenna/Weight,Antenna/Manufacturing Complexity")]
    public void EachScopeUnticksApplyUncertaintyOnItsRiskInputsAndClosesTheDialog(string scope, string expected)
    {
        ClientApplication client = Client("Antenna");
        int closings = 0;
        client.AddInClosed += id => closings++;

        Form form = RunDialog(client, scope, DialogResult.OK);

        Assert.Equal(expected.Split(','), RiskOff(client));
        Assert.True(form.IsDisposed);
        Assert.Equal(1, closings);
        client.Project.Save();
        Assert.Equal(expected.Split(',').Length, File.ReadAllText(client.Project.FilePath).Split(new[] { "ApplyRisk=\"false\"" }, StringSplitOptions.None).Length - 1);
    }

    [Fact]
    public void CancelOnTheWarningOrNoScopeChangesNothingAndKeepsTheDialogOpen()
    {
        ClientApplication client = Client("Antenna");

        Form cancelled = RunDialog(client, "radioButtonProject", DialogResult.Cancel);
        Form noScope = RunDialog(client, null, DialogResult.OK);

        Assert.Empty(RiskOff(client));
        Assert.True(cancelled.Visible);
        Assert.True(noScope.Visible);
        cancelled.Close();
        noScope.Close();
    }

    [Fact]
    public void WithoutASelectedCostObjectTheErrorIsShownAndNothingChanges()
    {
        ClientApplication client = Client(null);
        var captions = new System.Collections.Generic.List<string>();

        Form form = RunDialog(client, "radioButtonProject", DialogResult.OK, captions.Add);

        Assert.Equal(new[] { "Reset Apply Uncertainty", "" }, captions);
        Assert.Empty(RiskOff(client));
        Assert.True(form.Visible);
        form.Close();
    }
}
