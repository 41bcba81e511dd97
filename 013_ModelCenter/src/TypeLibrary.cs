namespace ModelCenter
{
    using System.Runtime.InteropServices;

    // The type library's types that the interop files use and no file held: the coclass interface,
    // the event interface of ITradeStudyEvents and the enums passed as integers (no caller names a member).

    [ComImport, Guid("1B1A2B45-64FC-4EEF-A27E-7C64A46FB88E"), CoClass(typeof(ApplicationClass))]
    public interface Application : IModelCenter, ITradeStudyEvents_Event
    {
    }

    [ComEventInterface(typeof(ITradeStudyEvents), typeof(ITradeStudyEvents_EventProvider))]
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface ITradeStudyEvents_Event
    {
        event ITradeStudyEvents_StartToolRunEventHandler StartToolRun;
        event ITradeStudyEvents_EndToolRunEventHandler EndToolRun;
    }

    public enum MetadataType
    {
    }

    public enum MetadataAccess
    {
    }

    public enum VersionStatus
    {
    }
}
