namespace TruePlannerPlugIn
{
    public partial class TruePlanner
    {
        private TPApiSupport_16_4.TPApiSupport _tpApiSupport;
    }
}
