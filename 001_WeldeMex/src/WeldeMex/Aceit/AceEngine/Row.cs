namespace WeldeMex.Aceit.AceEngine
{
    /// <summary>One row of an estimate.</summary>
    public partial class Row
    {
        public enum StateType { Hidden, Locked }

        private unsafe TItem* m_Item;

        public unsafe Row(TItem* Item)
        {
            m_Item = Item;
        }
    }
}
