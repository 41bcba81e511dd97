using System.Collections.Generic;

namespace LaunchPadUtility
{
    /// <summary>
    /// Hands out the one string mapper the process shares: the window that loads its resource
    /// strings fills it, and the libraries read from it.
    /// </summary>
    public static class StringMapperFactory
    {
        private static readonly IStringMapper currentMapper = new StringMapper();

        public static IStringMapper GetCurrentMapper()
        {
            return currentMapper;
        }

        private class StringMapper : IStringMapper
        {
            private readonly Dictionary<string, string> values = new Dictionary<string, string>();

            // A key that was never set gives the key itself, so a message still says which text
            // is missing.
            public string GetValue(string key)
            {
                string value;
                return values.TryGetValue(key, out value) ? value : key;
            }

            public void SetValue(string key, string value)
            {
                values[key] = value;
            }
        }
    }
}
