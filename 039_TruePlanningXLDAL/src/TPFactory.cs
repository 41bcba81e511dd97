using TruePlanningXLDomain;

namespace TruePlanningXLDAL
{
    /// <summary> Create a TPBridge instance. </summary>
    public class TPFactory
    {
        /// <summary> Return a TPBridge instance. </summary>
        /// <param name="inMsg">   Custom message Dispenser. </param>
        /// <param name="inReg">   Registry Bridge. </param>
        /// <param name="inLog">   Log Manager. </param>
        /// <param name="callingClass">   the Name of the calling class.</param>
        public static ITPBridge GetTP(IMsgDispenser inMsg, IRegBridge inReg, ILogManager inLog, string callingClass)
        {
            // Always builds a new TPBridge per call, nothing cached or shared, so each caller owns
            // its bridge; arguments pass through unchecked, including null.
            return new TPBridge(inMsg, inReg, inLog, callingClass);
        }
    }
}
