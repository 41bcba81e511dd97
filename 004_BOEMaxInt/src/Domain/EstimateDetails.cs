/*
 * Holds an estimate's name and id as plain text.
 */
namespace BOEMaxInt.Domain
{
    public class EstimateDetails
    {
        public string Name { get; set; }
        public string Id { get; set; }
    }
}
