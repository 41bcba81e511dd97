using System.Windows.Forms;
using TruePlannerApi_16_4;

namespace ScalingTool
{
    /// <summary>
    /// The window of the "Scaling Tool" command, opened by ScalingTool.Exec with the client's application
    /// and the add-in's id; closing it tells the client that the add-in has closed.
    /// </summary>
    public class ScalingToolForm : Form
    {
        public IApplication Application { get; set; }
        public string AddInId { get; set; }

        public ScalingToolForm()
        {
            Text = "Scaling Tool";
            FormClosing += (sender, e) => Application.OnAddInClose(AddInId);
        }
    }
}
