// Example host: does the part of the cost tool's client program (not rebuilt here) that its add-ins need.
// It loads each add-in, hands it the client's IApplication over a project opened in the cost tool's
// stand-in, and runs the commands the add-ins register.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using TruePlannerAddIn;
using TruePlannerApi_16_4;

namespace TruePlannerHost
{
    public class ClientApplication : IApplication, Commands
    {
        public readonly TruePlanningApi_16_4.Application CostTool = new TruePlanningApi_16_4.Application();
        public readonly List<ITruePlannerAddIn> AddIns = new List<ITruePlannerAddIn>();
        /// <summary>Registered commands by title, with the add-in that registered them while it connected.</summary>
        public readonly Dictionary<string, ITruePlannerAddIn> CommandAddIns = new Dictionary<string, ITruePlannerAddIn>();
        ITruePlannerAddIn _connecting;
        public event Action<string> CommandAdded;
        public event Action<string> AddInClosed;

        public TruePlanningApi_16_4.ProjectClass Project { get; private set; }
        public Commands Commands => this;
        public TruePlannerApi_16_4.Project CurrentProject => Project;

        public void OpenProject(string path)
        {
            Project?.Close();
            Project = (TruePlanningApi_16_4.ProjectClass)CostTool.OpenProject(path);
        }

        /// <summary>Creates every add-in class of the assembly and connects it interactively.</summary>
        public void LoadAddIns(string assemblyPath)
        {
            // Assemblies that the add-in names by full name alone (such as a resource reader) come from its folder.
            string folder = Path.GetDirectoryName(Path.GetFullPath(assemblyPath));
            AppDomain.CurrentDomain.AssemblyResolve += (sender, e) =>
            {
                string file = Path.Combine(folder, new AssemblyName(e.Name).Name + ".dll");
                return File.Exists(file) ? Assembly.LoadFrom(file) : null;
            };
            foreach (Type type in Assembly.LoadFrom(assemblyPath).GetTypes().Where(t => typeof(ITruePlannerAddIn).IsAssignableFrom(t) && !t.IsAbstract))
            {
                var addIn = (ITruePlannerAddIn)Activator.CreateInstance(type);
                AddIns.Add(addIn);
                _connecting = addIn;
                addIn.OnConnect(this, TPConnectMode.tpConnectModeInteractive);
            }
        }

        public void New(string progID, string title, AddInUILocation uiLocation)
        {
            CommandAddIns[title] = _connecting;
            CommandAdded?.Invoke(title);
        }

        public void Run(string title) => CommandAddIns[title].Exec(title);

        public void OnAddInClose(string addInId) => AddInClosed?.Invoke(addInId);

        public void Close()
        {
            foreach (ITruePlannerAddIn addIn in AddIns)
            {
                try { addIn.OnDisConnect(); }
                catch (ArgumentException) { } // an add-in that releases the client as a COM object
            }
            Project?.Close();
        }
    }
}
