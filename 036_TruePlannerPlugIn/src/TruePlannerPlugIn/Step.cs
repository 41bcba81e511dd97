/*
 * Names three stages, SOURCE, PROJECT and VARS, in declared order.
 */
namespace TruePlannerPlugIn
{
    using System.Runtime.CompilerServices;
    using System.Windows.Forms;

    public enum Step
    {
        SOURCE,
        PROJECT,
        VARS
    }
}
