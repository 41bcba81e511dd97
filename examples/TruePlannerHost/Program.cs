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
            var client = new ClientApplication();
            if (args.Length > 0) client.OpenProject(args[0]);
            for (int i = 1; i < args.Length; i++) client.LoadAddIns(args[i]);
            Application.ThreadException += (s, e) => Console.Error.WriteLine(e.Exception);
            Application.EnableVisualStyles();
            Application.Run(new HostForm(client));
        }
    }
}
