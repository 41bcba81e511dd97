/*
 * A named input paired with a free-text description.
 */
namespace TrueBOE.Model
{
    public class InputItem
    {
        public string Name { get; set; }
        public string Description { get; set; }
    }
}
