using System.Windows.Forms;

namespace GalvaNo
{
    /// <summary>
    /// The category list of the search screen.
    /// </summary>
    public class MyDataGridView : DataGridView
    {
    }
}
