/*
 * Declares a log that takes messages, optionally with a detail level string.
 */
namespace EMViewerLib.Domain
{
    public interface IEMVLog
    {
        void AddMessage(string message);
        void AddMessage(string message, string detailLevel);
    }
}
