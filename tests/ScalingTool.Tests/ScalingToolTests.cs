using System.Linq;
using System.Windows.Forms;
using ScalingTool;
using TruePlannerAddIn;
using TruePlannerHost;
using Xunit;

public class ScalingToolTests
{
    [Fact]
    public void TheToolsCommandOpensTheScalingToolFormAndItsClosingIsReported()
    {
        var client = new ClientApplication();
        client.LoadAddIns(typeof(ScalingTool.ScalingTool).Assembly.Location);
        string closed = null;
        client.AddInClosed += id => closed = id;

        client.Run("Scaling Tool");

        ScalingToolForm form = Application.OpenForms.OfType<ScalingToolForm>().Single();
        Assert.True(form.Visible);
        Assert.Same(client, form.Application);
        form.Close();
        Assert.Equal(typeof(ScalingTool.ScalingTool).GUID.ToString(), closed);
    }

    [Fact]
    public void ABatchConnectAddsNoCommand()
    {
        var client = new ClientApplication();

        new ScalingTool.ScalingTool().OnConnect(client, TPConnectMode.tpConnectModeBatch);

        Assert.Empty(client.CommandAddIns);
    }
}
