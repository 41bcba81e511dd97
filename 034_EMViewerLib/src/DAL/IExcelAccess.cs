/*
 * Internal interface declaring one parameterless method that returns a string.
 */
namespace EMViewerLib.DAL
{
    interface IExcelAccess
    {
        string HelloWorld();
    }
}
