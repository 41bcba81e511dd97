using Melnoro.PlugIn.Hosts;

namespace TruePlannerPlugIn
{
    public partial class LANVEMEXPlugIn
    {
        /// <summary>ModelCenter hands in itself and the component's model; the plug-in talks to them through the host.</summary>
        public void construct(object modelCenter, object addToModel, object dataCollector)
        {
            host = new LANVEMEXModelCenterHost((ModelCenter.IModelCenter)modelCenter, (ModelCenter.IAddToModel)addToModel);
        }
    }
}
