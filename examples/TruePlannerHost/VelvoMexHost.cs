// Example host: does the part of the cost tool's client program (not rebuilt here) that the chart control
// (018 VelvoMex) needs. It hosts PRICEChartControl as the client's chart window does, with the chart's finding
// data listed below it, hands it the window that receives its messages, and calls the control's members named on the command line:
//   TruePlannerHost.exe -chart chart.xml [Member[:arg...][:resultFile] ...] [Exit]
// An argument @file stands for the text of that file; a result is printed, or written to resultFile.
using System;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using VelvoMex;

namespace TruePlannerHost
{
    public class VelvoMexHost : Form
    {
        public readonly PRICEChartControl ChartControl = new PRICEChartControl { Dock = DockStyle.Fill };
        /// <summary>The finding data of the chart, as the client lists it below the chart.</summary>
        public readonly FindingDataUserControl FindingData = new FindingDataUserControl { Dock = DockStyle.Bottom, Height = 120 };
        /// <summary>The chart configuration JSON the control last sent with UPDATECHARTCONFIGURATION.</summary>
        public string ChartConfiguration { get; private set; }

        public VelvoMexHost(string chartXmlPath, string[] calls)
        {
            Text = "TruePlanner - Chart";
            Size = new Size(1000, 600);
            Controls.Add(ChartControl);
            Controls.Add(FindingData);
            ChartControl.SetAdapterDllPtr(Handle);
            Call("CreateChart:@" + chartXmlPath + ":false:false");
            string findingData = ChartControl.GetHistoricalData();
            if (findingData != "") FindingData.SetDataSource(Newtonsoft.Json.JsonConvert.DeserializeObject<System.Data.DataTable>(findingData));
            Shown += (s, e) => { foreach (string call in calls) Call(call); };
        }

        public void Call(string call)
        {
            string[] parts = call.Split(':');
            if (parts[0] == "Exit") { Close(); return; }
            MethodInfo member = typeof(IPRICEChartInterface).GetMethod(parts[0]);
            ParameterInfo[] parameters = member.GetParameters();
            object[] args = parameters.Select((p, i) => Convert.ChangeType(parts[i + 1].StartsWith("@") ? File.ReadAllText(parts[i + 1].Substring(1)) : parts[i + 1],
                p.ParameterType, CultureInfo.InvariantCulture)).ToArray();
            object result = member.Invoke(ChartControl, args);
            if (parts.Length > parameters.Length + 1)
            {
                string file = parts[parameters.Length + 1];
                if (result is byte[]) File.WriteAllBytes(file, (byte[])result); else File.WriteAllText(file, Convert.ToString(result));
            }
            Console.WriteLine("{0} -> {1} {2}", parts[0], result is byte[] ? ((byte[])result).Length + " bytes" : result, ChartControl.GetErrorMessage());
        }

        protected override void WndProc(ref Message m)
        {
            if (m.Msg == DotNetChartMessage.DOTNETCHARTMESSAGE_UPDATECHARTCONFIGURATION)
            {
                ChartConfiguration = Marshal.PtrToStringUni(m.LParam);
                Console.WriteLine("UPDATECHARTCONFIGURATION " + ChartConfiguration);
                return;
            }
            base.WndProc(ref m);
        }
    }
}
