namespace WeldeMex.Aceit.AceEngine
{
    /// <summary>One column of an estimate.</summary>
    public partial class Column
    {
        public enum Content { Text, Cost }

        public enum CellBehavior { Text, Cost }
    }
}
