using System.Collections.Generic;

namespace WeldeMex.Aceit.AceEngine
{
    /// <summary>The rows and columns of a session's estimate.</summary>
    public partial class Estimate : Model, IEnumerable<Row>
    {
        public new IEnumerator<Row> GetEnumerator()
        {
            for (int i = 1; i <= Count; i++)
            {
                yield return this[i];
            }
        }
    }
}
