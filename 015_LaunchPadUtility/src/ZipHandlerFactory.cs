namespace LaunchPadUtility
{
    public static class ZipHandlerFactory
    {
        public enum HandlerType
        {
            Undefined,
            Test,
            Prod,
            DotNetZip
        }

        /// <summary>
        /// Prod and DotNetZip return the System.IO.Compression handler; Test and Undefined return null.
        /// </summary>
        public static IZipHandler GetZipHandler(HandlerType type)
        {
            IZipHandler retVal = null;

            if (type == HandlerType.Prod || type == HandlerType.DotNetZip)
            {
                retVal = new DotNetZip();
            }

            return retVal;
        }
    }
}
