/*
 * Declares an image cache, built using a string mapper and log, that reads and writes byte arrays
 * by name.
 */
using LaunchPadUtility;
using EMViewerLib.Domain;

namespace EMViewerLib.DAL
{
    public interface IImageHandler
    {
        void CreateAndFillImageCache(IStringMapper inSM, IEMVLog inLog);
        byte[] GetImageData(string name);
        void SaveImage(byte[] data, string name);
    }
}
