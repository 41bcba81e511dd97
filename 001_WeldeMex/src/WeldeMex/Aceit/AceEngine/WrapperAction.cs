/*
 * An AceAction with no actionable target that only carries the description given at construction.
 */
namespace WeldeMex.Aceit.AceEngine
{
    public class WrapperAction : AceAction
    {
        private string m_Description;

        public override string Description
        {
            get
            {
                return m_Description;
            }
        }

        public WrapperAction(string Description) : base((IActionable)null)
        {
            m_Description = Description;
        }
    }
}
