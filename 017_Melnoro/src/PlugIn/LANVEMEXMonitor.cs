/*
 * Abstract base class that stores a name given at construction and exposes it read-only.
 */
namespace Melnoro.PlugIn
{
    abstract class LANVEMEXMonitor
    {
        private string _name;
        public string name { get { return _name; } }

        public LANVEMEXMonitor(string n)
        {
            _name = n;
        }
    }
}
