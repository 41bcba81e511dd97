/*
 * Declares a managed wrapper for a COM class. Creating an ApplicationClass makes the runtime
 * activate the COM object registered under the Guid below. Every method, property and event here
 * has no managed body, so each call goes to that object through the interfaces the class lists.
 * The class declares no fields, so whatever state a series of calls builds up lives in the COM
 * object, and calls on one instance all act on that same object. Strings cross the boundary as
 * BSTRs, loosely typed and optional arguments as VARIANTs, and returned objects as IDispatch
 * pointers that callers cast to the interface they need.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace ModelCenter
{
    /// <summary>
    /// ComImport with the Guid makes new ApplicationClass() activate the COM class with that CLSID
    /// instead of running managed construction code; changing the Guid points activation at a
    /// different registration. FCanCreate marks the class as creatable. ComSourceInterfaces names
    /// the outgoing event interface in a null-separated, double-null-terminated list that holds one
    /// entry here; that entry is what the StartToolRun and EndToolRun events at the end are tied
    /// to. ClassInterfaceType.None means no class interface is generated, so the COM object is
    /// reached through IModelCenter, Application and the event interface.
    /// </summary>
    [ComImport]
    [TypeLibType(TypeLibTypeFlags.FCanCreate)]
    [Guid("BAACE1AB-EFDC-11D1-A4AD-00A024B5452E")]
    [ComSourceInterfaces("ModelCenter.ITradeStudyEvents\0\0")]
    [ClassInterface(ClassInterfaceType.None)]
    public class ApplicationClass : IModelCenter, Application, ITradeStudyEvents_Event
    {
        // Methods 

        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(1)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string getLastErrorMessage();
        /// <summary>
        /// Every method below is virtual extern with InternalCall, so the runtime supplies the body
        /// and the call goes to the COM object. The DispId is the dispatch identifier that
        /// late-bound clients use, and it has to match the COM class's own numbering. fileName goes
        /// out as a BSTR, and onConnectError is an optional VARIANT that C# callers may leave out.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(2)]
        public virtual extern void loadFile([MarshalAs(UnmanagedType.BStr)] string fileName, [Optional, MarshalAs(UnmanagedType.Struct)] object onConnectError);
        /// <summary>
        /// Both the name and the value are strings, so a number has to be passed as text, for
        /// example 3.5 as "3.5". Any conversion to the variable's own type is left to the COM
        /// object.
        /// </summary>
        [DispId(3), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern void setValue([MarshalAs(UnmanagedType.BStr)] string varName, [MarshalAs(UnmanagedType.BStr)] string value);
        /// <summary>
        /// The result is a VARIANT unpacked into object, so its runtime type depends on what the
        /// COM object returns. An empty VARIANT arrives as null. Callers should test or convert the
        /// result rather than assume one type.
        /// </summary>
        [DispId(4), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object getValue([MarshalAs(UnmanagedType.BStr)] string varName);
        /// <summary>
        /// xPos and yPos are optional VARIANTs. Omitting them sends a missing-argument marker, not
        /// zero, so leaving them out is a different call from passing 0 explicitly.
        /// </summary>
        [DispId(5), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern void createComponent([MarshalAs(UnmanagedType.BStr)] string serverPath, [MarshalAs(UnmanagedType.BStr)] string name, [MarshalAs(UnmanagedType.BStr)] string parent, [Optional, MarshalAs(UnmanagedType.Struct)] object xPos, [Optional, MarshalAs(UnmanagedType.Struct)] object yPos);
        /// <summary>
        /// The link is described entirely by two strings, a variable name and an equation text, and
        /// this declaration does nothing with either before the call.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(6)]
        public virtual extern void createLink([MarshalAs(UnmanagedType.BStr)] string variable, [MarshalAs(UnmanagedType.BStr)] string equation);
        [DispId(7), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern void newModel([Optional, MarshalAs(UnmanagedType.Struct)] object modelType);
        [DispId(8), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern void saveModel();
        [DispId(9), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern void saveModelAs([MarshalAs(UnmanagedType.BStr)] string fileName);
        [DispId(10), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern void closeModel();
        [DispId(11), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern void loadModel([MarshalAs(UnmanagedType.BStr)] string fileName, [Optional, MarshalAs(UnmanagedType.Struct)] object onConnectError);
        /// <summary>
        /// Returned objects are marshaled as IDispatch, so the managed result is a runtime callable
        /// wrapper typed only as object. Cast it to the matching interface, or use late binding, to
        /// reach its members. The same applies to every IDispatch return below.
        /// </summary>
        [DispId(12), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object getVariable([MarshalAs(UnmanagedType.BStr)] string name);
        [DispId(13), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object getComponent([MarshalAs(UnmanagedType.BStr)] string name);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(14)]
        public virtual extern void exit();
        /// <summary>
        /// DispIds from here on are written partly in hex and partly in decimal; for example 0x10
        /// is 16 and 20 follows 0x13. They are not contiguous, and declaration order does not
        /// follow them. Each value identifies one member of the COM class, so an id cannot be
        /// renumbered or reused to fill a gap.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x10)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object createDataCollector([MarshalAs(UnmanagedType.BStr)] string tradeStudyType, [MarshalAs(UnmanagedType.BStr)] string setup);
        /// <summary>
        /// tradeStudyEnd (0x11) and tradeStudyStart (20) are independent calls. Nothing in this
        /// class pairs them or checks their order.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x11)]
        public virtual extern void tradeStudyEnd();
        /// <summary>
        /// showProgressDialog is a VARIANT rather than a bool, so a caller may pass a boxed true or
        /// false or omit it entirely.
        /// </summary>
        [DispId(0x13), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object createJobManager([Optional, MarshalAs(UnmanagedType.Struct)] object showProgressDialog);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(20)]
        public virtual extern void tradeStudyStart();
        /// <summary>
        /// Nothing is cached on the managed side: each call asks the COM object again, so the
        /// status has to be polled to see a later change.
        /// </summary>
        [DispId(0x15), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern bool getHaltStatus();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x16)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object getModel();
        /// <summary>
        /// The name matches the Windows API and Windows Forms message boxes, but this is a member
        /// of the COM class and is called on its object. force is an optional VARIANT.
        /// </summary>
        [DispId(0x17), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern void MessageBox([MarshalAs(UnmanagedType.BStr)] string msg, [Optional, MarshalAs(UnmanagedType.Struct)] object force);
        /// <summary>
        /// Takes the same string name as getValue and returns the same kind of VARIANT-backed
        /// object, so the same type checks apply to its result.
        /// </summary>
        [DispId(0x18), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object getValueAbsolute([MarshalAs(UnmanagedType.BStr)] string varName);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x1a)]
        public virtual extern void setScheduler([MarshalAs(UnmanagedType.BStr)] string scheduler);
        [DispId(0x1b), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern void removeComponent([MarshalAs(UnmanagedType.BStr)] string name);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x1c)]
        public virtual extern void breakLink([MarshalAs(UnmanagedType.BStr)] string variable);
        /// <summary>
        /// The handle comes back as a plain int. Where a managed API wants an IntPtr, convert it
        /// with new IntPtr(value).
        /// </summary>
        [DispId(0x1d), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern int getHWND();
        /// <summary>
        /// checkout has DispId 30 and checkout2 has DispId 40. checkout2 takes the same feature
        /// string plus a productRelease string, and both return IDispatch.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(30)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object checkout([MarshalAs(UnmanagedType.BStr)] string feature);
        [DispId(40), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object checkout2([MarshalAs(UnmanagedType.BStr)] string feature, [MarshalAs(UnmanagedType.BStr)] string productRelease);
        /// <summary>
        /// The macro's result comes back as a VARIANT in object; it is null for an empty VARIANT
        /// and otherwise a boxed value of whatever type the COM object produced. useMCObject is
        /// optional.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x1f)]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object runMacro([MarshalAs(UnmanagedType.BStr)] string macro, [Optional, MarshalAs(UnmanagedType.Struct)] object useMCObject);
        /// <summary>
        /// AssemblyType is the only optional argument; name and parent are required strings.
        /// </summary>
        [DispId(0x20), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object createAssembly([MarshalAs(UnmanagedType.BStr)] string name, [MarshalAs(UnmanagedType.BStr)] string parent, [Optional, MarshalAs(UnmanagedType.Struct)] object AssemblyType);
        /// <summary>
        /// All three arguments are strings, so the compiler cannot catch them being given in the
        /// wrong order; keep the order name, type, parent as declared.
        /// </summary>
        [DispId(0x21), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object createAssemblyVariable([MarshalAs(UnmanagedType.BStr)] string name, [MarshalAs(UnmanagedType.BStr)] string type, [MarshalAs(UnmanagedType.BStr)] string parent);
        /// <summary>
        /// Source and destination are both plain strings, so swapping srcComp and destComp compiles
        /// without complaint.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x23)]
        public virtual extern void autoLink([MarshalAs(UnmanagedType.BStr)] string srcComp, [MarshalAs(UnmanagedType.BStr)] string destComp);
        /// <summary>
        /// reserved is an optional VARIANT that callers can simply omit.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x24)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object getLinks([Optional, MarshalAs(UnmanagedType.Struct)] object reserved);
        [DispId(0x25), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string getModelUUID();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x26)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object getFormatter([MarshalAs(UnmanagedType.BStr)] string format);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x27)]
        public virtual extern void invokeHelp(int pageID);
        /// <summary>
        /// Takes the same type and optional setup pair as createTradeStudy but returns nothing. Use
        /// createTradeStudy when a handle to the study is needed.
        /// </summary>
        [DispId(0x29), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern void launchTradeStudy([MarshalAs(UnmanagedType.BStr)] string type, [Optional, MarshalAs(UnmanagedType.Struct)] object setup);
        /// <summary>
        /// Four required arguments come first, then three optional VARIANTs that C# callers can
        /// skip or set by name. plugIn goes out as IDispatch, so a managed object passed here is
        /// exposed to the COM object through a COM callable wrapper. The int result has the same
        /// type as the hwnd parameter of destroyPlugInFrame, showPlugInFrame, hidePlugInFrame and
        /// setIconPlugInFrame.
        /// </summary>
        [DispId(0x2a), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern int createPlugInFrame([MarshalAs(UnmanagedType.BStr)] string name, [MarshalAs(UnmanagedType.BStr)] string title, [MarshalAs(UnmanagedType.BStr)] string reserved, [MarshalAs(UnmanagedType.IDispatch)] object plugIn, [Optional, MarshalAs(UnmanagedType.Struct)] object showFavorites, [Optional, MarshalAs(UnmanagedType.Struct)] object defaultHeight, [Optional, MarshalAs(UnmanagedType.Struct)] object defaultWidth);
        [DispId(0x2b), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern void setAlternateParentFrame(int hwnd);
        [DispId(0x2c), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern void displayAboutBox();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x2d)]
        public virtual extern void halt();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x2e)]
        public virtual extern void displayPreferencesDialog();
        [DispId(0x2f), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern void run([MarshalAs(UnmanagedType.BStr)] string variableArray);
        /// <summary>
        /// index is a required VARIANT rather than an int, so any boxed value marshals.
        /// removeDataMonitor takes the same component and index pair and returns a bool.
        /// </summary>
        [DispId(0x30), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object getDataMonitor([MarshalAs(UnmanagedType.BStr)] string component, [MarshalAs(UnmanagedType.Struct)] object index);
        /// <summary>
        /// Unlike createComponent's optional VARIANT positions, x and y here are required ints.
        /// </summary>
        [DispId(0x31), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object createDataMonitor([MarshalAs(UnmanagedType.BStr)] string component, [MarshalAs(UnmanagedType.BStr)] string name, int x, int y);
        [DispId(0x32), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern bool isOkToClose();
        /// <summary>
        /// The result is a 16-bit short, so it lies in the range -32768 to 32767.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x33)]
        public virtual extern short addIcon([MarshalAs(UnmanagedType.BStr)] string iconFile);
        [DispId(0x34), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern bool removeDataMonitor([MarshalAs(UnmanagedType.BStr)] string component, [MarshalAs(UnmanagedType.Struct)] object index);
        [DispId(0x35), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern void destroyPlugInFrame(int hwnd);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x36)]
        public virtual extern void showPlugInFrame(int hwnd);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x37)]
        public virtual extern void hidePlugInFrame(int hwnd);
        [DispId(0x38), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern void setIconPlugInFrame(int hwnd, [MarshalAs(UnmanagedType.BStr)] string iconFile);
        [DispId(0x39), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern void setUserName([MarshalAs(UnmanagedType.BStr)] string userName);
        [DispId(0x3a), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern void setPassword([MarshalAs(UnmanagedType.BStr)] string password);
        /// <summary>
        /// popup goes in as a bool. The int result has the same type as the hwnd that
        /// closeHTMLViewer and HTMLViewerWaitForClose take.
        /// </summary>
        [DispId(0x3b), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern int launchHTMLViewer([MarshalAs(UnmanagedType.BStr)] string url, bool popup);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(60)]
        public virtual extern void runAntFile([MarshalAs(UnmanagedType.BStr)] string fileName);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x3d)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object getGlobalParameters();
        [DispId(0x3e), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern bool closeHTMLViewer(int hwnd);
        [DispId(0x3f), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern void HTMLViewerWaitForClose(int hwnd);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x40)]
        public virtual extern int HTMLViewerGetMyHWND();
        [DispId(0x42), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object getActiveJobManager();
        [DispId(0x43), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object getPreference([MarshalAs(UnmanagedType.BStr)] string pref);
        /// <summary>
        /// The parameters keep the names __MIDL__IModelCenter0000 and __MIDL__IModelCenter0001.
        /// Calls that use named arguments must spell them exactly, and renaming them would break
        /// those calls without changing any marshaling.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x44)]
        public virtual extern void internalLicensing([MarshalAs(UnmanagedType.BStr)] string __MIDL__IModelCenter0000, int __MIDL__IModelCenter0001);
        [DispId(0x45), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string getModelCenterPath();
        /// <summary>
        /// x, y and screen go in by value. tx and ty are ref VARIANTs, so the caller must pass
        /// assignable object variables and read them only after the call returns, when they hold
        /// whatever the COM object stored.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(70)]
        public virtual extern void transformAVPoint(int x, int y, bool screen, [MarshalAs(UnmanagedType.Struct)] ref object tx, [MarshalAs(UnmanagedType.Struct)] ref object ty);
        /// <summary>
        /// Lookup is by int index here, while the data monitor methods above take a VARIANT index.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x47)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object getDataExplorer(int index);
        /// <summary>
        /// Takes the same int-index form as getDataExplorer, with its own DispId 0x49.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x49)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object getDataCollector(int index);
        [DispId(0x4a), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object parallelInstance();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x4b)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object getLogger();
        [DispId(0x4c), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object unAssociatedInstance();
        /// <summary>
        /// Takes the same four required arguments as createPlugInFrame and extends the optional
        /// VARIANT tail from three to five, adding minimumHeight and minimumWidth. Named arguments
        /// avoid miscounting the positions.
        /// </summary>
        [DispId(0x4d), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern int createPlugInFrame2([MarshalAs(UnmanagedType.BStr)] string name, [MarshalAs(UnmanagedType.BStr)] string title, [MarshalAs(UnmanagedType.BStr)] string reserved, [MarshalAs(UnmanagedType.IDispatch)] object plugIn, [Optional, MarshalAs(UnmanagedType.Struct)] object showFavorites, [Optional, MarshalAs(UnmanagedType.Struct)] object defaultHeight, [Optional, MarshalAs(UnmanagedType.Struct)] object defaultWidth, [Optional, MarshalAs(UnmanagedType.Struct)] object minimumHeight, [Optional, MarshalAs(UnmanagedType.Struct)] object minimumWidth);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x4e)]
        public virtual extern void configureLogging(bool enableLogging);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x4f)]
        public virtual extern void moveComponent([MarshalAs(UnmanagedType.BStr)] string component, [MarshalAs(UnmanagedType.BStr)] string parent, [Optional, MarshalAs(UnmanagedType.Struct)] object index);
        /// <summary>
        /// The XML text is passed as one BSTR. getXMLExtension reads values back by node name,
        /// attribute name and attribute value, all as strings.
        /// </summary>
        [DispId(80), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern void setXMLExtension([MarshalAs(UnmanagedType.BStr)] string xml);
        [DispId(0x51), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string getXMLExtension([MarshalAs(UnmanagedType.BStr)] string nodeName, [MarshalAs(UnmanagedType.BStr)] string attributeName, [MarshalAs(UnmanagedType.BStr)] string attributeValue);
        /// <summary>
        /// The AssemblyStyle enum is passed by value as its underlying integer, while width and
        /// height are optional VARIANTs. getAssemblyStyle returns these through ref ints instead.
        /// </summary>
        [DispId(0x53), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern void setAssemblyStyle([MarshalAs(UnmanagedType.BStr)] string assemblyName, AssemblyStyle style, [Optional, MarshalAs(UnmanagedType.Struct)] object width, [Optional, MarshalAs(UnmanagedType.Struct)] object height);
        /// <summary>
        /// width and height are ref int, so callers pass initialized int variables, for example 0,
        /// and read the COM object's values from them after the call. The style itself is the
        /// return value.
        /// </summary>
        [DispId(0x54), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern AssemblyStyle getAssemblyStyle([MarshalAs(UnmanagedType.BStr)] string assemblyName, ref int width, ref int height);
        [DispId(0x55), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object getAssembly([MarshalAs(UnmanagedType.BStr)] string name);
        /// <summary>
        /// Takes createComponent's arguments plus an initString, and, unlike createComponent,
        /// returns the new component as IDispatch.
        /// </summary>
        [DispId(0x56), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object createAndInitComponent([MarshalAs(UnmanagedType.BStr)] string serverPath, [MarshalAs(UnmanagedType.BStr)] string name, [MarshalAs(UnmanagedType.BStr)] string parent, [MarshalAs(UnmanagedType.BStr)] string initString, [Optional, MarshalAs(UnmanagedType.Struct)] object xPos, [Optional, MarshalAs(UnmanagedType.Struct)] object yPos);
        [DispId(0x57), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string getLicensingPath();
        /// <summary>
        /// Macro text and macro language are stored and fetched separately by macro name. The
        /// setters below take the same name first, then the new value.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x59)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string getMacroScript([MarshalAs(UnmanagedType.BStr)] string macroName);
        [DispId(90), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern void setMacroScript([MarshalAs(UnmanagedType.BStr)] string macroName, [MarshalAs(UnmanagedType.BStr)] string script);
        [DispId(0x5b), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string getMacroScriptLanguage([MarshalAs(UnmanagedType.BStr)] string macroName);
        [DispId(0x5c), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern void setMacroScriptLanguage([MarshalAs(UnmanagedType.BStr)] string macroName, [MarshalAs(UnmanagedType.BStr)] string language);
        /// <summary>
        /// isAppMacro goes in as a bool alongside the macro name.
        /// </summary>
        [DispId(0x5d), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern void addNewMacro([MarshalAs(UnmanagedType.BStr)] string macroName, bool isAppMacro);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x5e)]
        public virtual extern void launchMacroEditor([MarshalAs(UnmanagedType.BStr)] string macroName);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x5f)]
        public virtual extern void startGUIMode([Optional, MarshalAs(UnmanagedType.Struct)] object showDialogs);
        /// <summary>
        /// Listing units takes two nested loops: count the categories, fetch each category name by
        /// index, then count and fetch the units of each category by that name. Whether indexes
        /// start at 0 or 1 is up to the COM object, not this declaration.
        /// </summary>
        [DispId(0x60), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern int getNumUnitCategories();
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x61)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string getUnitCategoryName(int index);
        [DispId(0x62), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern int getNumUnits([MarshalAs(UnmanagedType.BStr)] string category);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x63)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string getUnitName([MarshalAs(UnmanagedType.BStr)] string category, int index);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(100)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object createTradeStudy([MarshalAs(UnmanagedType.BStr)] string type, [Optional, MarshalAs(UnmanagedType.Struct)] object setup);
        [DispId(0x65), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern void setPreference([MarshalAs(UnmanagedType.BStr)] string pref, [MarshalAs(UnmanagedType.BStr)] string value);
        [DispId(0x67), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object getNetworkLocations();
        /// <summary>
        /// The parameter is named VersionStatus, the same as its enum type, which is legal C#.
        /// checkinMessage is a required string.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x68)]
        public virtual extern void saveVersionedModel(VersionStatus VersionStatus, [MarshalAs(UnmanagedType.BStr)] string checkinMessage);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x69)]
        public virtual extern void saveVersionedModelAs([MarshalAs(UnmanagedType.BStr)] string fileName, VersionStatus VersionStatus, [MarshalAs(UnmanagedType.BStr)] string checkinMessage);
        [DispId(0x6a), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object getVariableMetaData([MarshalAs(UnmanagedType.BStr)] string name);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x6b)]
        public virtual extern void dumpComDebug();
        /// <summary>
        /// The chosen path comes back as a BSTR. filters, initialUri and hwnd are optional
        /// VARIANTs.
        /// </summary>
        [DispId(0x6c), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string showFileBrowseDialog([MarshalAs(UnmanagedType.BStr)] string title, [Optional, MarshalAs(UnmanagedType.Struct)] object filters, [Optional, MarshalAs(UnmanagedType.Struct)] object initialUri, [Optional, MarshalAs(UnmanagedType.Struct)] object hwnd);
        /// <summary>
        /// selectedFilter is a ref int, so the caller supplies a starting value and reads back the
        /// one the COM object leaves in it. The optional VARIANTs follow it and can be set by name.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x73)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string showFileSaveDialog([MarshalAs(UnmanagedType.BStr)] string title, ref int selectedFilter, [Optional, MarshalAs(UnmanagedType.Struct)] object initialFilename, [Optional, MarshalAs(UnmanagedType.Struct)] object filters, [Optional, MarshalAs(UnmanagedType.Struct)] object initialUri, [Optional, MarshalAs(UnmanagedType.Struct)] object hwnd);
        /// <summary>
        /// callback goes out as IDispatch, so a managed object passed here is exposed to the COM
        /// object through a COM callable wrapper.
        /// </summary>
        [DispId(0x6d), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern void setLoginCallback([MarshalAs(UnmanagedType.IDispatch)] object callback);
        [DispId(110), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object createDataHistoryVariable();
        [DispId(0x6f), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern bool getRunOnlyMode();
        /// <summary>
        /// Paired with getRunOnlyMode; the flag goes in as a bool.
        /// </summary>
        [DispId(0x70), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern void setRunOnlyMode(bool shouldBeInRunOnly);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x71)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object createDataExplorer([MarshalAs(UnmanagedType.BStr)] string tradeStudyType, [MarshalAs(UnmanagedType.BStr)] string setup);
        [DispId(0x72), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object getFileSystemInfo([MarshalAs(UnmanagedType.BStr)] string url);
        /// <summary>
        /// A SAFEARRAY of BSTR is converted into a managed string[], so each call yields a separate
        /// array that the caller may change freely.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x74)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_BSTR)]
        public virtual extern string[] getTradeStudyFilters();
        /// <summary>
        /// format is a bare int with no enum, and dataExplorer goes out as IDispatch.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x75)]
        public virtual extern void saveTradeStudy([MarshalAs(UnmanagedType.BStr)] string uri, int format, [MarshalAs(UnmanagedType.IDispatch)] object dataExplorer);
        /// <summary>
        /// dataExplorer travels as IDispatch, so any object obtained from this wrapper, such as one
        /// returned by createDataExplorer, can be passed straight back.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x76)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object getDataCollectorForDataExplorer([MarshalAs(UnmanagedType.IDispatch)] object dataExplorer);
        [DispId(0x77), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern void launchDataCollectorPlugIn([MarshalAs(UnmanagedType.BStr)] string plugInName, [MarshalAs(UnmanagedType.IDispatch)] object dataExplorer);
        /// <summary>
        /// Reports its outcome as a bool, whereas loadFile returns nothing.
        /// </summary>
        [DispId(120), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        public virtual extern bool guiLoadFile([MarshalAs(UnmanagedType.BStr)] string fileName);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x79)]
        public virtual extern void guiSaveModel();
        /// <summary>
        /// These getters have no DispId and no MarshalAs. They are reached through the implemented
        /// interfaces, and their strings use default COM string marshaling. There are no setters.
        /// </summary>
        public virtual extern string modelDirectory { [MethodImpl(MethodImplOptions.InternalCall)] get; }
        public virtual extern string appFullPath { [MethodImpl(MethodImplOptions.InternalCall)] get; }
        /// <summary>
        /// Adding or removing a handler goes through ITradeStudyEvents_Event, which ties the
        /// handler to the ITradeStudyEvents source named in ComSourceInterfaces.
        /// </summary>
        public virtual extern event ITradeStudyEvents_StartToolRunEventHandler StartToolRun;
        /// <summary>
        /// Removing a handler with -= goes through the same event interface as adding it.
        /// </summary>
        public virtual extern event ITradeStudyEvents_EndToolRunEventHandler EndToolRun;
    }



}
