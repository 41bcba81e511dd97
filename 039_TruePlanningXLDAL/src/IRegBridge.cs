/*
 * Declares settings lookups: install and app-data directories, current-user values with a
 * caller-supplied default, per-app help locations and a pipe flag, plus one country and escalation
 * update.
 */
namespace TruePlanningXLDAL
{
    public interface IRegBridge
    {
        string GetTPInstallationLocation(string tpVersion);
        string GetCURegValue(string keyName, string keyId, string defaultValue);
        string GetCleanTruePlaningXLInstallDir();
        string GetTPAppDataDirectory();
        void UpdateCountryEscData(string countryName, string escName);
        string GetHelpURL(string appName);
        

        bool GetNamedPipeAsyncValue();
    }
}
