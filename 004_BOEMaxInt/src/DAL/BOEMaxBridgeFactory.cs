/*
 * Hands out the bridge selected by a static run mode shared by every caller in the process.
 * SetRunMode maps "Prod", "Test", "Provided" and "Undefined" to the Type enum; GetBOEMaxBridge
 * then builds a new BOEMaxBridge for Prod, a new BOEMaxBridgeStub for Test, returns the instance
 * given to SetIBridge for Provided, and null otherwise.
 */
using BOEMaxApiUtilities;
using BOEMaxInt.Domain;

namespace BOEMaxInt.DAL
{
    public static class BOEMaxBridgeFactory
    {
        public enum Type { Undefined = 0, Prod = 1, Test = 2, Provided = 3 };
        private static IBOEMaxBridge _IBOEMaxBridge;
        private static Type _runMode;

        public static IBOEMaxBridge GetBOEMaxBridge()
        {
            IBOEMaxBridge BOEMaxBridge = null;

            switch (_runMode)
            {
                case Type.Prod:
                    BOEMaxBridge = new BOEMaxBridge();//return a valid BOEMaxBridge object
                    break;
                case Type.Test:
                    BOEMaxBridge = new BOEMaxBridgeStub(); //Test version
                    break;
                case Type.Provided:
                    // Null if SetIBridge was never called.
                    BOEMaxBridge = _IBOEMaxBridge;
                    break;
                default:
                    BOEMaxBridge = null;
                    break;
            }


            return BOEMaxBridge;
        }

        public static void SetIBridge(IBOEMaxBridge inBridge)
        {
            _IBOEMaxBridge = inBridge;
        }

        public static void SetRunMode(string runMode)
        {
            switch (runMode)
            {
                case "Prod":
                    _runMode = Type.Prod;
                    break;
                case "Test":
                    _runMode = Type.Test;
                    break;
                case "Provided":
                    _runMode = Type.Provided;
                    break;
                case "Undefined":
                    _runMode = Type.Undefined;
                    break;
                // Unknown text leaves the previous mode in place; before any SetRunMode call the
                // mode is Undefined.
                default:
                    break;
            }

        }


    }
}
