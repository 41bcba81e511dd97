namespace WeldeMex.Aceit.AceEngine
{
    /// <summary>An estimate item kept off the row sheet (risk specification, CDF, matrix, milestone profile).</summary>
    public interface IOffSheetItem
    {
    }

    /// <summary>A collection of off-sheet items, reached by key.</summary>
    public interface IOffSheetItemCollection
    {
        void RemoveItem(string ItemKey);
        IOffSheetItem FindItem(string ItemKey);
    }
}
