using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Windows.Forms;
using ComponentPlugIn;
using Melnoro.CAD;
using Melnoro.PlugIn;
using ModelCenterHost;
using RemoteCAD;
using Xunit;

/// <summary>The RemoteCAD service in its own process on a free port of this machine, for the tests of one class.</summary>
public sealed class RemoteCADServiceFixture : IDisposable
{
    public readonly int Port;
    readonly Process _service;

    public RemoteCADServiceFixture()
    {
        var listener = new TcpListener(IPAddress.Loopback, 0);
        listener.Start();
        Port = ((IPEndPoint)listener.LocalEndpoint).Port;
        listener.Stop();
        _service = Process.Start(new ProcessStartInfo("mono", "\"" + typeof(RemoteCADService).Assembly.Location + "\" " + Port) { UseShellExecute = false, RedirectStandardOutput = true });
        _service.StandardOutput.ReadLine();
    }

    public void Dispose()
    {
        _service.Kill();
    }
}

/// <summary>The CAD plug-in framework in the example ModelCenter host, its remote client against the RemoteCAD service.</summary>
public class CADPlugInTests : IClassFixture<RemoteCADServiceFixture>
{
    readonly int Port;

    public CADPlugInTests(RemoteCADServiceFixture service)
    {
        Port = service.Port;
    }

    readonly string _dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "melnoro-" + Guid.NewGuid())).FullName;

    /// <summary>A bracket part, and a model whose component links its length, width and mass.</summary>
    string Model(int restart = -1)
    {
        File.WriteAllText(Path.Combine(_dir, "bracket.txt"), "length = 2\nwidth = 3\nthickness = 0.5\nvolume := length * width * thickness\nmass := volume * 7.8\n");
        string setup = "<RemoteCADPlugIn><Settings><Filename>" + Path.Combine(_dir, "bracket.txt") + "</Filename><Restart>" + restart + "</Restart>"
            + "<RemoteServer>127.0.0.1</RemoteServer><RemotePort>" + Port + "</RemotePort><UseRemote>true</UseRemote></Settings><Variables>"
            + "<Variable Name=\"length\" IsInput=\"True\" UserData=\"length\"/><Variable Name=\"width\" IsInput=\"True\" UserData=\"width\"/>"
            + "<Variable Name=\"mass\" IsInput=\"False\" UserData=\"mass\"/></Variables></RemoteCADPlugIn>";
        string path = Path.Combine(_dir, "bracket.model");
        new System.Xml.Linq.XElement("Model",
            new System.Xml.Linq.XElement("Variable", new System.Xml.Linq.XAttribute("Name", "length"), new System.Xml.Linq.XAttribute("Type", "double"), new System.Xml.Linq.XAttribute("IsInput", true), new System.Xml.Linq.XAttribute("Value", "2")),
            new System.Xml.Linq.XElement("Variable", new System.Xml.Linq.XAttribute("Name", "width"), new System.Xml.Linq.XAttribute("Type", "double"), new System.Xml.Linq.XAttribute("IsInput", true), new System.Xml.Linq.XAttribute("Value", "3")),
            new System.Xml.Linq.XElement("Variable", new System.Xml.Linq.XAttribute("Name", "mass"), new System.Xml.Linq.XAttribute("Type", "double"), new System.Xml.Linq.XAttribute("IsInput", false), new System.Xml.Linq.XAttribute("Value", "")),
            new System.Xml.Linq.XElement("PlugIn", setup)).Save(path);
        return path;
    }

    /// <summary>Ends the plug-in as the host does; its remote client is then let go without a finalizer call over the channel (it hangs the test runner under Mono).</summary>
    static void End(IComponentPlugIn plugIn)
    {
        plugIn.onEnd();
        GC.SuppressFinalize(((PHXCADPlugIn)plugIn).cadSession.cadTool);
    }

    static ModelCenterApplication App(string model)
    {
        // The host's windows give its thread the message loop's context, on which the plug-in's workers report back.
        System.Threading.SynchronizationContext.SetSynchronizationContext(new WindowsFormsSynchronizationContext());
        return new ModelCenterApplication(new Form().Handle, Path.GetDirectoryName(model), "Model");
    }

    [Fact]
    public void RunPushesTheChangedInputsRegeneratesThePartAndReturnsTheOutputs()
    {
        string model = Model();
        ModelCenterApplication app = App(model);
        IComponentPlugIn plugIn = Program.CreatePlugIn("RemoteCAD.RemoteCADPlugIn, RemoteCAD", app);
        Program.LoadModel(model, app, plugIn);
        app.Component.Variable("width").SetByUser("4");

        plugIn.run();

        Assert.Equal(31.2, double.Parse(app.Component.Variable("mass").Value, System.Globalization.CultureInfo.InvariantCulture), 6);
        End(plugIn);
    }

    class LicensedClient : LANVEMEXRemoteCADClient, IPHXLicensedTool
    {
        public LicensedClient(PHXCADPlugInSettings settings) : base(0, settings) { }
    }

    [Fact]
    public void ATool_thatNeedsALicenceIsRefusedByTheLicenceServerAndDoesNotRun()
    {
        string model = Model();
        ModelCenterApplication app = App(model);
        var settings = new PHXCADPlugInSettings("RemoteCAD", new LANVEMEXVersion("1.0.0", ReleaseType.FINAL, "", 1));
        var plugIn = new PHXCADPlugIn(settings, new LicensedClient(settings), "RemoteCAD");
        plugIn.construct(app.Proxy, app.Component.Proxy, null);
        Program.LoadModel(model, app, plugIn);

        Exception e = Assert.Throws<Exception>(() => plugIn.run());

        Assert.Equal("No license available for RemoteCAD", e.Message);
        Assert.Equal("", app.Component.Variable("mass").Value);
        End(plugIn);
    }

    [Fact]
    public void TheSetupRoundTripsThroughToStringAndFromString()
    {
        string model = Model(restart: 3);
        ModelCenterApplication app = App(model);
        IComponentPlugIn first = Program.CreatePlugIn("RemoteCAD.RemoteCADPlugIn, RemoteCAD", app);
        Program.LoadModel(model, app, first);
        string setup = first.toString();

        var second = new ModelCenterApplication(IntPtr.Zero, _dir, "Model");
        foreach (ModelCenterVariable v in app.Component.Variables.Values)
            second.Component.Variables[v.Name] = new ModelCenterVariable(second.Component, v.Name, v.Type, v.IsInput);
        IComponentPlugIn restored = Program.CreatePlugIn("RemoteCAD.RemoteCADPlugIn, RemoteCAD", second);
        restored.fromString(setup);

        Assert.Equal(setup, restored.toString());
        End(first);
        End(restored);
        Assert.Contains("<Restart>3</Restart>", setup);
        Assert.Contains("<Variable Name=\"mass\" IsInput=\"False\" UserData=\"mass\" />", setup);
    }

    [Fact]
    public void TheRestartPolicyClosesTheCADSessionAfterEachRunAndTheNextRunReopensIt()
    {
        string model = Model(restart: 1);
        ModelCenterApplication app = App(model);
        var plugIn = (PHXCADPlugIn)Program.CreatePlugIn("RemoteCAD.RemoteCADPlugIn, RemoteCAD", app);
        Program.LoadModel(model, app, plugIn);

        plugIn.run();
        Assert.False(plugIn.cadSession.connected);
        app.Component.Variable("length").SetByUser("1");
        plugIn.run();

        Assert.Equal(11.7, double.Parse(app.Component.Variable("mass").Value, System.Globalization.CultureInfo.InvariantCulture), 6);
        End(plugIn);
    }

    [Fact]
    public void TheOptionsFormWritesTheRestartPolicyToTheSettingsOnOK()
    {
        var settings = new PHXCADPlugInSettings("RemoteCAD", new LANVEMEXVersion("1.0.0", ReleaseType.FINAL, "", 1));
        settings.remoteServer = "127.0.0.1";
        settings.remotePort = Port;
        var client = new LANVEMEXRemoteCADClient(0, settings);
        using (var form = new PHXCADOptionsForm(settings, new PHXCADSession(client)))
        {
            form.Show();
            ((RadioButton)form.Controls.Find("restartEveryButton", true).Single()).Checked = true;
            ((Button)form.Controls.Find("okButton", true).Single()).PerformClick();
        }

        Assert.Equal(1, settings.restart);
        GC.SuppressFinalize(client);
    }

    [Fact]
    public void SettingConnectedFirstOpensTheConnection()
    {
        System.Threading.SynchronizationContext.SetSynchronizationContext(new WindowsFormsSynchronizationContext());
        var settings = new PHXCADPlugInSettings("RemoteCAD", new LANVEMEXVersion("1.0.0", ReleaseType.FINAL, "", 1));
        settings.remoteServer = "127.0.0.1";
        settings.remotePort = Port;
        var client = new LANVEMEXRemoteCADClient(0, settings);

        client.connected = true;

        Assert.True(client.connected);
        client.connected = false;
        GC.SuppressFinalize(client);
    }

    [Fact]
    public void AFailedConnectionReleasesItsChannelAndTheNextCallConnectsAgain()
    {
        System.Threading.SynchronizationContext.SetSynchronizationContext(new WindowsFormsSynchronizationContext());
        var settings = new PHXCADPlugInSettings("RemoteCAD", new LANVEMEXVersion("1.0.0", ReleaseType.FINAL, "", 1));
        settings.remoteServer = "127.0.0.1";
        var listener = new TcpListener(IPAddress.Loopback, 0);
        listener.Start();
        settings.remotePort = ((IPEndPoint)listener.LocalEndpoint).Port;
        listener.Stop();
        var client = new LANVEMEXRemoteCADClient(0, settings);
        int channels = System.Runtime.Remoting.Channels.ChannelServices.RegisteredChannels.Length;

        Assert.ThrowsAny<Exception>(() => client.toolName);
        Assert.Equal(channels, System.Runtime.Remoting.Channels.ChannelServices.RegisteredChannels.Length);
        settings.remotePort = Port;

        Assert.Equal("RemoteCAD", client.toolName);
        GC.SuppressFinalize(client);
    }

    [Fact]
    public void TheClientsFinalizerDoesNotThrowOnceTheServiceIsGone()
    {
        var service = new RemoteCADServiceFixture();
        System.Threading.SynchronizationContext.SetSynchronizationContext(new WindowsFormsSynchronizationContext());
        var settings = new PHXCADPlugInSettings("RemoteCAD", new LANVEMEXVersion("1.0.0", ReleaseType.FINAL, "", 1));
        settings.remoteServer = "127.0.0.1";
        settings.remotePort = service.Port;
        var client = new LANVEMEXRemoteCADClient(0, settings);
        Assert.Equal("RemoteCAD", client.toolName);
        service.Dispose();

        typeof(LANVEMEXRemoteCADClient).GetMethod("Finalize", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).Invoke(client, null);
        GC.SuppressFinalize(client);
    }

    [Fact]
    public void ABoundTypedForANumericArrayVariableIsStored()
    {
        var doubles = new LANVEMEXVarInfo { type = LANVEMEXType.DOUBLE_ARRAY };
        var ints = new LANVEMEXVarInfo { type = LANVEMEXType.INT_ARRAY };
        var props = new Melnoro.PlugIn.Forms.LANVEMEXPropsCtl { varInfo = doubles };
        // An error box, if one is shown, is closed so that the test ends.
        var timer = new Timer { Interval = 200 };
        timer.Tick += (s, e) => { foreach (Form f in Application.OpenForms.OfType<Form>().ToList()) f.Close(); };
        timer.Start();

        props.Controls.Find("lbTextBox", true).Single().Text = "1.5";
        props.varInfo = ints;
        props.Controls.Find("ubTextBox", true).Single().Text = "7";

        timer.Stop();
        Assert.Equal("1.5", doubles.lowerBound);
        Assert.Equal("7", ints.upperBound);
    }

    [Fact]
    public void TheVariablePickerListsThePartsParametersAndAddsThePickedOnesToTheComponent()
    {
        string model = Model();
        ModelCenterApplication app = App(model);
        IComponentPlugIn plugIn = Program.CreatePlugIn("RemoteCAD.RemoteCADPlugIn, RemoteCAD", app);
        Program.LoadModel(model, app, plugIn);
        plugIn.show();
        PHXCADPlugInForm form = Application.OpenForms.OfType<PHXCADPlugInForm>().Single();
        var timer = new Timer { Interval = 100 };
        timer.Tick += (s, e) =>
        {
            PHXCADSelectVarsForm picker = Application.OpenForms.OfType<PHXCADSelectVarsForm>().SingleOrDefault();
            if (picker == null) return;
            timer.Stop();
            ((ToolStripButton)typeof(PHXCADSelectVarsForm).GetField("listViewToolStripButton", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).GetValue(picker)).PerformClick();
            ((Button)picker.Controls.Find("selectAllButton", true).Single()).PerformClick();
            ((Button)picker.Controls.Find("okButton", true).Single()).PerformClick();
        };
        timer.Start();

        Assert.Equal(DialogResult.OK, form.selectVariables());

        Assert.Equal(new[] { "length", "mass", "thickness", "volume", "width" }, app.Component.Variables.Keys.OrderBy(k => k));
        Assert.False(app.Component.Variable("volume").IsInput);
        form.Close();
        End(plugIn);
    }
}
