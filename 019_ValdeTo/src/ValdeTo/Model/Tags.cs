using System.Collections.Generic;

namespace ValdeTo.Model
{
    /// <summary>The JSON held in a data set's Tags column: {"Keywords":["a","b"]}.</summary>
    public class Tags
    {
        public List<string> Keywords { get; set; } = new List<string>();
    }
}
