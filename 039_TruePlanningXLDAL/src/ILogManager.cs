/*
 * Declares a single sink for log messages passed as strings.
 */
namespace TruePlanningXLDAL
{
    public interface ILogManager
    {
        void LogMsg(string msg);
    }
}
