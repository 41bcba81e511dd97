/*
 * Holds a project's name and owner; ToString shows them as name [owner], for example Budget
 * [admin].
 */
using TruePlanningApi_16_4;
using System.Windows.Forms;

namespace TruePlannerPlugIn
{
    public class TrueProject
    {
        public string name;
        public string owner;

        public TrueProject(string name, string owner)
        {
            this.name = name;
            this.owner = owner;
        }

        public override string ToString() {
            return name + " [" + owner + "]";
        }
    }
}
