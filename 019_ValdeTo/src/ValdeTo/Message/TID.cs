namespace ValdeTo.Message
{
    /// <summary>
    /// Ids of the messages the control sends to the client's adapter window. WM_USER is 1024; the client uses the
    /// same numbers.
    /// </summary>
    public static class TID
    {
        /// <summary>lParam: the selected finding and its data set as JSON (UTF-16), valid while the window handles it.</summary>
        public const uint DOTNETMESSAGE_SELECTEDFINDING = 1025;
    }
}
