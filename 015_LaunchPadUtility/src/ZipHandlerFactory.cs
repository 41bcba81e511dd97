namespace LaunchPadUtility
{
    public static class ZipHandlerFactory
    {
        public enum HandlerType
        {
            Undefined,
            Test,
            Prod
        }

        /// <summary>
        /// Only Prod returns a handler; Test and Undefined return null.
        /// </summary>
        public static IZipHandler GetZipHandler(HandlerType type)
        {
            IZipHandler retVal = null;

            if (type == HandlerType.Prod)
            {
                retVal = new DotNetZip();
            }

            return retVal;
        }
    }
}
