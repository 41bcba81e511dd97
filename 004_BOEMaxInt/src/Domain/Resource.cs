/*
 * Holds one resource's id, description and numeric value.
 */
namespace BOEMaxInt.Domain
{
    public class Resource
    {
        public string Id { get; set; }
        public string Desc { get; set; }
        public double Value { get; set; }
    }
}
