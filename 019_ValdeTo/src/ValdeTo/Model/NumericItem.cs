namespace ValdeTo.Model
{
    /// <summary>The range of a numeric category, shown expanded in the filter grid as Min and Max.</summary>
    public class NumericItem
    {
        public string Min { get; set; }
        public string Max { get; set; }

        public override string ToString()
        {
            return Min + " - " + Max;
        }
    }
}
