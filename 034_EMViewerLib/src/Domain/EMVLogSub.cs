/*
 * No-op IEMVLog implementation: both AddMessage overloads discard the message, and FileName is
 * only stored.
 */
namespace EMViewerLib.Domain
{
    public class EMVLogSub : IEMVLog
    {
        public string FileName { get; set; }

        public void AddMessage(string message)
        {
        }
        public void AddMessage(string message, string detailLevel)
        {
        }
    }
}
