using TruePlanningXLDAL;
using TruePlanningXLDomain;

namespace TruePlanningXLBrain
{
    /// <summary>
    /// Holds the dispensers and bridges that the add-in engine creates and the brain works
    /// through: Excel commands, messages, the cost tool, files, XML, the registry and the log.
    /// </summary>
    public class EngineBucket
    {
        public ICmdDispenser myCmd;
        public IMsgDispenser myMsg;
        public ITPBridge myTP;
        public IFileBridge myFB;
        public IXmlBridge myXB;
        public IRegBridge myReg;
        public ILogManager myLog;
    }
}
