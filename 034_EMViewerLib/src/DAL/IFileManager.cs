namespace EMViewerLib.DAL
{
    /// <summary>
    /// The file manager's type; FileManager's members are static.
    /// </summary>
    public interface IFileManager
    {
    }
}
