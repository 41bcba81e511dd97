/*
 * Holds a list of keyword strings, which starts empty instead of null.
 */
using System.Collections.Generic;

namespace EvroRix
{
    public class Tags
    {
        public List<string> Keywords { get; set; }

        public Tags()
        {
            Keywords = new List<string>();
        }
    }
}
