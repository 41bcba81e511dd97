// Stand-in for a CAD system's remote service, the server that the plug-in framework's remote client
// (Melnoro.CAD.LANVEMEXRemoteCADClient) reaches over .NET Remoting at tcp://server:port/PHXCADService.
// A CAD system is not rebuilt: a "part" is a text file of parameters, one a line, "name = value" for a
// driving parameter and "name := expression" for one the regeneration works out from the others.
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Channels;
using System.Runtime.Remoting.Channels.Tcp;
using System.Text.RegularExpressions;
using System.Threading;
using Melnoro.CAD;
using Melnoro.PlugIn;

namespace RemoteCAD
{
    public class RemoteCADService : MarshalByRefObject, IPHXRemoteCADTool
    {
        private readonly Dictionary<string, string> _values = new Dictionary<string, string>();
        private readonly Dictionary<string, string> _expressions = new Dictionary<string, string>();
        private string _loadedFile;

        /// <summary>Serves one service object on this machine's port until the process ends.</summary>
        public static TcpServerChannel Serve(int port)
        {
            var channel = new TcpServerChannel("RemoteCAD" + port, port);
            ChannelServices.RegisterChannel(channel, false);
            RemotingServices.Marshal(new RemoteCADService(), "PHXCADService");
            return channel;
        }

        public static void Main(string[] args)
        {
            Serve(args.Length > 0 ? int.Parse(args[0]) : 5814);
            Console.WriteLine("RemoteCAD serving PHXCADService");
            Thread.Sleep(Timeout.Infinite);
        }

        public override object InitializeLifetimeService()
        {
            return null;
        }

        public void create(int cadSystem, PHXCADPlugInSettings settings)
        {
        }

        public void ping()
        {
        }

        public bool connected { get; set; }

        public PHXCADPlugInSettings settings
        {
            set { }
        }

        public string toolName
        {
            get { return "RemoteCAD"; }
        }

        public string toolFileFilter
        {
            get { return "Parameter files (*.txt)|*.txt"; }
        }

        public string companyName
        {
            get { return "RemoteCAD"; }
        }

        public string getWarningMessage()
        {
            return "";
        }

        public void loadFile(string name)
        {
            _values.Clear();
            _expressions.Clear();
            foreach (string line in File.ReadAllLines(name).Where(l => l.Trim() != ""))
            {
                Match m = Regex.Match(line, @"^\s*(\w+)\s*(:?=)\s*(.*?)\s*$");
                if (!m.Success)
                    throw new Exception("Bad parameter line: " + line);
                if (m.Groups[2].Value == ":=")
                    _expressions[m.Groups[1].Value] = m.Groups[3].Value;
                _values[m.Groups[1].Value] = m.Groups[2].Value == ":=" ? "" : m.Groups[3].Value;
            }
            _loadedFile = name;
        }

        public void closeFile()
        {
            _loadedFile = null;
        }

        public string getLoadedFile()
        {
            return _loadedFile;
        }

        public List<PHXCADVarInfo> listVars()
        {
            return _values.Keys.Select(name => new PHXCADVarInfo(name, _expressions.ContainsKey(name) ? LANVEMEXState.OUTPUT : LANVEMEXState.INPUT) { userData = name, userVar = true }).ToList();
        }

        public List<PHXCADVarInfo> listVars(PHXCADVarFoundEvent func)
        {
            List<PHXCADVarInfo> vars = listVars();
            if (func != null)
                vars.ForEach(v => func(v));
            return vars;
        }

        /// <summary>Regenerates: works out each derived parameter, in file order, from the values before it.</summary>
        public void run()
        {
            foreach (var expression in _expressions)
            {
                string text = Regex.Replace(expression.Value, @"[A-Za-z_]\w*", m => _values.ContainsKey(m.Value) ? "(" + _values[m.Value] + ")" : m.Value);
                _values[expression.Key] = Convert.ToString(new DataTable().Compute(text, ""), CultureInfo.InvariantCulture);
            }
        }

        public string getValue(string cadName)
        {
            string value;
            return _values.TryGetValue(cadName, out value) ? value : "";
        }

        public void setValue(string cadName, string value)
        {
            if (!_values.ContainsKey(cadName))
                throw new Exception("No parameter " + cadName);
            _values[cadName] = value;
        }
    }

    /// <summary>
    /// The CAD system's plug-in for ModelCenter: the framework's plug-in over the remote client, with
    /// the settings they share. ModelCenter creates it by its class.
    /// </summary>
    public class RemoteCADPlugIn : PHXCADPlugIn
    {
        public RemoteCADPlugIn() : this(new PHXCADPlugInSettings("RemoteCAD", new LANVEMEXVersion("1.0.0", ReleaseType.FINAL, "", 1)))
        {
        }

        private RemoteCADPlugIn(PHXCADPlugInSettings settings)
            : base(settings, new LANVEMEXRemoteCADClient((int)LANVEMEXRemoteCADClient.CADSystem.GEODUCK, settings), "RemoteCAD")
        {
            settings.useRemote = true;
        }
    }
}
