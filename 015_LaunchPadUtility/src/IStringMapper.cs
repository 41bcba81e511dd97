namespace LaunchPadUtility
{
    /// <summary>
    /// Maps a string key (a message or caption id such as "Err_0021") to its localized text.
    /// </summary>
    public interface IStringMapper
    {
        string GetValue(string key);
        void SetValue(string key, string value);
    }
}
