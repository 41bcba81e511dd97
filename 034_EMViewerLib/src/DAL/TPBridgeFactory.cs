/*
 * Builds the bridge object for the data layer. Every call returns a new TPBridge made from the
 * string mapper, whatever log is passed.
 */
using EMViewerLib.Domain;
using LaunchPadUtility;

namespace EMViewerLib.DAL
{
    public static class TPBridgeFactory
    {
        public enum BridgeType
        {
            Undefined,
            Test,
            Prod
        }

        public static ITruePlanningBridge GetTPBridge(IStringMapper sm, IEMVLog log)
        {
            ITruePlanningBridge retVal;

            ITruePlanningBridge tpBridge = new TPBridge(sm);

            retVal = tpBridge;
            return retVal;
        }
    }
}
