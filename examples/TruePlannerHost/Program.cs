using System;
using System.Linq;
using System.Windows.Forms;

namespace TruePlannerHost
{
    static class Program
    {
        /// <summary>TruePlannerHost.exe project.xml [add-in.dll ...]</summary>
        [STAThread]
        static void Main(string[] args)
        {
            if (args.Length > 0 && args[0] == "-galvano") { GalvaNoHost.Run(args); return; }
            if (args.Length > 1 && args[0] == "-valdeto") { ValdeToHost.Run(args); return; }
            if (args.Length > 1 && args[0] == "-chart") { Application.Run(new VelvoMexHost(args[1], args.Skip(2).ToArray())); return; }
            var client = new ClientApplication();
            if (args.Length > 0) client.OpenProject(args[0]);
            for (int i = 1; i < args.Length; i++) client.LoadAddIns(args[i]);
            Application.ThreadException += (s, e) => Console.Error.WriteLine(e.Exception);
            Application.EnableVisualStyles();
            Application.Run(new HostForm(client));
        }
    }
}
