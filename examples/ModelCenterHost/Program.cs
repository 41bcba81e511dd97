// Example host: plays ModelCenter's part for its plug-ins, and no more. It creates the plug-in by its class
// (ModelCenter creates it by ProgId through COM, which Mono has not), hands it the application and the
// component (construct), restores its setup (fromString), shows its window (show), sets inputs, runs it
// (run), prints the component's variables, saves the model with the setup (toString) and ends it (onEnd).
// The model file keeps the component's variables and the plug-in's setup:
//   <Model><Variable Name= Type= IsInput= Value=/>...<PlugIn>setup</PlugIn></Model>
//
//   ModelCenterHost.exe <plug-in class, assembly> <model file> [show] [input=value ...]
using System;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using System.Xml.Linq;
using ComponentPlugIn;

namespace ModelCenterHost
{
    public static class Program
    {
        [STAThread]
        public static int Main(string[] args)
        {
            if (args.Length < 2)
            {
                Console.Error.WriteLine("usage: ModelCenterHost <plug-in class, assembly> <model file> [show] [input=value ...]");
                return 2;
            }
            try
            {
                using (var window = new Form { Text = "ModelCenter" })
                    Session(args, new ModelCenterApplication(window.Handle, Path.GetDirectoryName(Path.GetFullPath(args[1])), "Model"));
                return 0;
            }
            catch (Exception e)
            {
                Console.Error.WriteLine(e.Message);
                return 1;
            }
        }

        /// <summary>One session of the component: the plug-in from its creation to onEnd.</summary>
        public static void Session(string[] args, ModelCenterApplication app)
        {
            IComponentPlugIn plugIn = CreatePlugIn(args[0], app);
            if (File.Exists(args[1]))
                LoadModel(args[1], app, plugIn);
            if (args.Contains("show"))
                Show(plugIn);
            foreach (string input in args.Skip(2).Where(a => a.Contains("=")))
                app.Component.Variable(input.Substring(0, input.IndexOf('='))).SetByUser(input.Substring(input.IndexOf('=') + 1));
            if (app.Component.Variables.Count > 0)
            {
                plugIn.run();
                foreach (ModelCenterVariable variable in app.Component.Variables.Values)
                    Console.WriteLine("{0} {1} = {2}", variable.IsInput ? "input " : "output", variable.Name, variable.Value);
            }
            SaveModel(args[1], app, plugIn);
            plugIn.onEnd();
        }

        /// <summary>Creates the plug-in from its class and hands it ModelCenter and the component.</summary>
        public static IComponentPlugIn CreatePlugIn(string className, ModelCenterApplication app)
        {
            var plugIn = (IComponentPlugIn)Activator.CreateInstance(Type.GetType(className, true));
            plugIn.construct(app.Proxy, app.Component.Proxy, null);
            return plugIn;
        }

        /// <summary>Creates the component's saved variables, then hands the plug-in its saved setup.</summary>
        public static void LoadModel(string path, ModelCenterApplication app, IComponentPlugIn plugIn)
        {
            XElement model = XElement.Load(path);
            foreach (XElement v in model.Elements("Variable"))
                app.Component.Variables[(string)v.Attribute("Name")] = new ModelCenterVariable(app.Component, (string)v.Attribute("Name"), (string)v.Attribute("Type"), (bool)v.Attribute("IsInput")) { Value = (string)v.Attribute("Value") };
            plugIn.fromString((string)model.Element("PlugIn"));
        }

        public static void SaveModel(string path, ModelCenterApplication app, IComponentPlugIn plugIn)
        {
            new XElement("Model",
                app.Component.Variables.Values.Select(v => new XElement("Variable", new XAttribute("Name", v.Name), new XAttribute("Type", v.Type), new XAttribute("IsInput", v.IsInput), new XAttribute("Value", v.Value))),
                new XElement("PlugIn", plugIn.toString())).Save(path);
        }

        /// <summary>Shows the plug-in's window and keeps the application's message loop going until every window it opened is closed.</summary>
        public static void Show(IComponentPlugIn plugIn)
        {
            int open = Application.OpenForms.Count;
            plugIn.show();
            while (Application.OpenForms.Count > open)
            {
                Application.DoEvents();
                Thread.Sleep(20);
            }
        }
    }
}
