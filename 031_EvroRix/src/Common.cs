namespace EvroRix
{
    /// <summary>What becomes of the work whose exception is reported to Common.ProcessException.</summary>
    public enum ProcessPriority
    {
        /// <summary>The work stops; its caller gets no result.</summary>
        Abort
    }

    /// <summary>Reports an exception that the cost tool's COM wrappers catch, in the program's message box.</summary>
    public static class Common
    {
        public static void ProcessException(string message, ProcessPriority priority)
        {
            ApplicationSpace.EvroRixMessageBox.Show(message);
        }
    }
}
