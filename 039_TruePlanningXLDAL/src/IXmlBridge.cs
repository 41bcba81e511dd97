/*
 * Declares loading Preferences from a file named by the caller.
 */
using TruePlanningXLDomain;

namespace TruePlanningXLDAL
{
    public interface IXmlBridge
    {
        Preferences GetPreferences(string fileName);
    }
}
