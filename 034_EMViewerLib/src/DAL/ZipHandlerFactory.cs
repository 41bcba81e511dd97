/*
 * Maps a handler type to a zip implementation. Only Prod yields an object.
 */
using EMViewerLib.Application;
using LaunchPadUtility;

namespace EMViewerLib.DAL
{
    public static class ZipHandlerFactory
    {
        public enum HandlerType
        {
            Undefined,
            Test,
            Prod
        }

        public static IZipHandler GetZipHandler(ZipHandlerFactory.HandlerType type)
        {
            IZipHandler retVal = null;

            switch (type)
            {
                case ZipHandlerFactory.HandlerType.Prod:

                    retVal = new DotNetZip();
                    break;

                // Test and Undefined return null, so callers must check the result.
                default:
                    break;
            }

            return retVal;
        }
    }
}
