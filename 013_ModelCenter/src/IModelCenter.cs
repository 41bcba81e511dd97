/*
 * Declares the main dispatch-only COM interface of a COM server. Through it, .NET code loads,
 * builds, runs and saves models, reads and writes variables by name, and drives trade studies,
 * data collectors and explorers, plug-in frames, macros, units and preferences. Each call goes
 * through IDispatch::Invoke with the DispId on the member. Strings cross as BSTR, optional and
 * loosely typed arguments cross as VARIANT, and object results come back as IDispatch references
 * for use through dynamic or a matching interface. A failing server call reaches the caller as an
 * exception.
 */
namespace ModelCenter
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// Dispatch ids are sparse and out of declaration order. checkout2 is 40 but sits after
    /// checkout (30), and showFileSaveDialog is 115 between ids 108 and 109. Binding goes by id, so
    /// moving a declaration changes nothing, while editing an id sends the call to a different
    /// server member.
    /// </summary>
    [ComImport()]
    [Guid("BAACE1AA-EFDC-11D1-A4AD-00A024B5452E")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    [TypeLibType(TypeLibTypeFlags.FDispatchable)]
    public interface IModelCenter
    {

        /// <summary>
        /// Takes no arguments and returns the server's message text as a BSTR, converted to a
        /// managed string.
        /// </summary>
        [DispId(1)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string getLastErrorMessage();

        /// <summary>
        /// onConnectError is an optional VARIANT. If it is omitted, the server receives
        /// VT_ERROR/DISP_E_PARAMNOTFOUND instead of a value. loadModel (id 11) has the same shape.
        /// </summary>
        [DispId(2)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void loadFile([In] [MarshalAs(UnmanagedType.BStr)] string fileName, [Optional] [In] [MarshalAs(UnmanagedType.Struct)] object onConnectError);

        /// <summary>
        /// Both the variable name and the value go as strings, so a caller passing a number formats
        /// it as text first.
        /// </summary>
        [DispId(3)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void setValue([In] [MarshalAs(UnmanagedType.BStr)] string varName, [In] [MarshalAs(UnmanagedType.BStr)] string value);

        /// <summary>
        /// Returns a VARIANT that reaches managed code as a boxed value of whatever type the server
        /// chose. Check its type before casting it.
        /// </summary>
        [DispId(4)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object getValue([In] [MarshalAs(UnmanagedType.BStr)] string varName);

        /// <summary>
        /// serverPath, name and parent are required. xPos and yPos are optional VARIANTs that can
        /// be left out. Nothing is returned, unlike createAndInitComponent (id 86), which also
        /// takes an initString and returns an IDispatch.
        /// </summary>
        [DispId(5)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void createComponent([In] [MarshalAs(UnmanagedType.BStr)] string serverPath, [In] [MarshalAs(UnmanagedType.BStr)] string name, [In] [MarshalAs(UnmanagedType.BStr)] string parent, [Optional] [In] [MarshalAs(UnmanagedType.Struct)] object xPos, [Optional] [In] [MarshalAs(UnmanagedType.Struct)] object yPos);

        /// <summary>
        /// Takes the target variable name and the equation text, both as BSTRs. breakLink (id 28)
        /// takes only the variable name.
        /// </summary>
        [DispId(6)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void createLink([In] [MarshalAs(UnmanagedType.BStr)] string variable, [In] [MarshalAs(UnmanagedType.BStr)] string equation);

        /// <summary>
        /// modelType is an optional VARIANT, so newModel() with no argument is a valid call.
        /// </summary>
        [DispId(7)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void newModel([Optional] [In] [MarshalAs(UnmanagedType.Struct)] object modelType);

        [DispId(8)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void saveModel();

        /// <summary>
        /// saveModel takes no file name, while saveModelAs passes one as a BSTR.
        /// </summary>
        [DispId(9)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void saveModelAs([In] [MarshalAs(UnmanagedType.BStr)] string fileName);

        [DispId(10)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void closeModel();

        /// <summary>
        /// Same signature as loadFile but bound to id 11, so it reaches a different server member.
        /// </summary>
        [DispId(11)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void loadModel([In] [MarshalAs(UnmanagedType.BStr)] string fileName, [Optional] [In] [MarshalAs(UnmanagedType.Struct)] object onConnectError);

        /// <summary>
        /// Looks up by a name string and returns an IDispatch reference. getComponent (id 13) works
        /// the same way.
        /// </summary>
        [DispId(12)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object getVariable([In] [MarshalAs(UnmanagedType.BStr)] string name);

        [DispId(13)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object getComponent([In] [MarshalAs(UnmanagedType.BStr)] string name);

        [DispId(14)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void exit();

        /// <summary>
        /// Takes two BSTRs and returns an IDispatch. createDataExplorer (id 113) has the same
        /// signature under a different id.
        /// </summary>
        [DispId(16)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object createDataCollector([In] [MarshalAs(UnmanagedType.BStr)] string tradeStudyType, [In] [MarshalAs(UnmanagedType.BStr)] string setup);

        /// <summary>
        /// tradeStudyEnd is id 17 and tradeStudyStart is id 20, although both are declared near
        /// each other.
        /// </summary>
        [DispId(17)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void tradeStudyEnd();

        /// <summary>
        /// showProgressDialog is an optional VARIANT, so callers may pass a bool or leave it out.
        /// </summary>
        [DispId(19)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object createJobManager([Optional] [In] [MarshalAs(UnmanagedType.Struct)] object showProgressDialog);

        [DispId(20)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void tradeStudyStart();

        /// <summary>
        /// The server's VARIANT_BOOL result is converted to a .NET bool.
        /// </summary>
        [DispId(21)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool getHaltStatus();

        [DispId(22)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object getModel();

        /// <summary>
        /// force is an optional VARIANT and msg is required.
        /// </summary>
        [DispId(23)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void MessageBox([In] [MarshalAs(UnmanagedType.BStr)] string msg, [Optional] [In] [MarshalAs(UnmanagedType.Struct)] object force);

        /// <summary>
        /// Has the same shape as getValue (id 4), with a name in and a VARIANT out, but is bound to
        /// id 24.
        /// </summary>
        [DispId(24)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object getValueAbsolute([In] [MarshalAs(UnmanagedType.BStr)] string varName);

        [DispId(26)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void setScheduler([In] [MarshalAs(UnmanagedType.BStr)] string scheduler);

        [DispId(27)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void removeComponent([In] [MarshalAs(UnmanagedType.BStr)] string name);

        [DispId(28)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void breakLink([In] [MarshalAs(UnmanagedType.BStr)] string variable);

        /// <summary>
        /// The window handle is returned as a 32-bit int. Every hwnd parameter in this interface is
        /// typed the same way.
        /// </summary>
        [DispId(29)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        int getHWND();

        [DispId(30)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object checkout([In] [MarshalAs(UnmanagedType.BStr)] string feature);

        /// <summary>
        /// Adds a productRelease BSTR to checkout's single feature argument, and also returns an
        /// IDispatch.
        /// </summary>
        [DispId(40)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object checkout2([In] [MarshalAs(UnmanagedType.BStr)] string feature, [In] [MarshalAs(UnmanagedType.BStr)] string productRelease);

        /// <summary>
        /// Returns the macro's result as a VARIANT. useMCObject is optional.
        /// </summary>
        [DispId(31)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object runMacro([In] [MarshalAs(UnmanagedType.BStr)] string macro, [Optional] [In] [MarshalAs(UnmanagedType.Struct)] object useMCObject);

        /// <summary>
        /// The optional parameter AssemblyType is a VARIANT and is a different thing from the
        /// AssemblyStyle enum used by setAssemblyStyle.
        /// </summary>
        [DispId(32)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object createAssembly([In] [MarshalAs(UnmanagedType.BStr)] string name, [In] [MarshalAs(UnmanagedType.BStr)] string parent, [Optional] [In] [MarshalAs(UnmanagedType.Struct)] object AssemblyType);

        /// <summary>
        /// All three arguments are required strings, and the new variable comes back as an
        /// IDispatch.
        /// </summary>
        [DispId(33)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object createAssemblyVariable([In] [MarshalAs(UnmanagedType.BStr)] string name, [In] [MarshalAs(UnmanagedType.BStr)] string type, [In] [MarshalAs(UnmanagedType.BStr)] string parent);

        /// <summary>
        /// Takes the source and destination components as two name strings and returns nothing.
        /// </summary>
        [DispId(35)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void autoLink([In] [MarshalAs(UnmanagedType.BStr)] string srcComp, [In] [MarshalAs(UnmanagedType.BStr)] string destComp);

        [DispId(36)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object getLinks([Optional] [In] [MarshalAs(UnmanagedType.Struct)] object reserved);

        /// <summary>
        /// Returns the identifier as a BSTR string, not as a System.Guid.
        /// </summary>
        [DispId(37)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string getModelUUID();

        [DispId(38)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object getFormatter([In] [MarshalAs(UnmanagedType.BStr)] string format);

        [DispId(39)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void invokeHelp(int pageID);

        [DispId(41)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void launchTradeStudy([In] [MarshalAs(UnmanagedType.BStr)] string type, [Optional] [In] [MarshalAs(UnmanagedType.Struct)] object setup);

        /// <summary>
        /// name, title, reserved and plugIn are required. plugIn crosses as IDispatch, so a managed
        /// object passed here is exposed to the server through a COM callable wrapper.
        /// showFavorites, defaultHeight and defaultWidth are optional VARIANTs. The int result has
        /// the same type as the hwnd taken by destroyPlugInFrame, showPlugInFrame, hidePlugInFrame
        /// and setIconPlugInFrame.
        /// </summary>
        [DispId(42)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        int createPlugInFrame([In] [MarshalAs(UnmanagedType.BStr)] string name, [In] [MarshalAs(UnmanagedType.BStr)] string title, [In] [MarshalAs(UnmanagedType.BStr)] string reserved, [In] [MarshalAs(UnmanagedType.IDispatch)] object plugIn, [Optional] [In] [MarshalAs(UnmanagedType.Struct)] object showFavorites, [Optional] [In] [MarshalAs(UnmanagedType.Struct)] object defaultHeight, [Optional] [In] [MarshalAs(UnmanagedType.Struct)] object defaultWidth);

        [DispId(43)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void setAlternateParentFrame(int hwnd);

        [DispId(44)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void displayAboutBox();

        [DispId(45)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void halt();

        [DispId(46)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void displayPreferencesDialog();

        /// <summary>
        /// Takes a single BSTR, so any group of variables must be packed into one string by the
        /// caller.
        /// </summary>
        [DispId(47)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void run([In] [MarshalAs(UnmanagedType.BStr)] string variableArray);

        /// <summary>
        /// index is a VARIANT but not optional, so a value must always be supplied.
        /// removeDataMonitor (id 52) requires it in the same way.
        /// </summary>
        [DispId(48)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object getDataMonitor([In] [MarshalAs(UnmanagedType.BStr)] string component, [In] [MarshalAs(UnmanagedType.Struct)] object index);

        /// <summary>
        /// Unlike createComponent, the position here is two required ints rather than optional
        /// VARIANTs.
        /// </summary>
        [DispId(49)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object createDataMonitor([In] [MarshalAs(UnmanagedType.BStr)] string component, [In] [MarshalAs(UnmanagedType.BStr)] string name, int x, int y);

        [DispId(50)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool isOkToClose();

        /// <summary>
        /// Returns a 16-bit short rather than an int.
        /// </summary>
        [DispId(51)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        short addIcon([In] [MarshalAs(UnmanagedType.BStr)] string iconFile);

        [DispId(52)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool removeDataMonitor([In] [MarshalAs(UnmanagedType.BStr)] string component, [In] [MarshalAs(UnmanagedType.Struct)] object index);

        [DispId(53)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void destroyPlugInFrame(int hwnd);

        [DispId(54)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void showPlugInFrame(int hwnd);

        [DispId(55)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void hidePlugInFrame(int hwnd);

        /// <summary>
        /// Takes the frame as an int hwnd plus an icon file path BSTR.
        /// </summary>
        [DispId(56)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void setIconPlugInFrame(int hwnd, [In] [MarshalAs(UnmanagedType.BStr)] string iconFile);

        [DispId(57)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void setUserName([In] [MarshalAs(UnmanagedType.BStr)] string userName);

        [DispId(58)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void setPassword([In] [MarshalAs(UnmanagedType.BStr)] string password);

        /// <summary>
        /// url and popup are both required, and the int result matches the hwnd taken by
        /// closeHTMLViewer and HTMLViewerWaitForClose.
        /// </summary>
        [DispId(59)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        int launchHTMLViewer([In] [MarshalAs(UnmanagedType.BStr)] string url, bool popup);

        [DispId(60)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void runAntFile([In] [MarshalAs(UnmanagedType.BStr)] string fileName);

        [DispId(61)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object getGlobalParameters();

        [DispId(62)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool closeHTMLViewer(int hwnd);

        [DispId(63)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void HTMLViewerWaitForClose(int hwnd);

        [DispId(64)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        int HTMLViewerGetMyHWND();

        [DispId(66)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object getActiveJobManager();

        /// <summary>
        /// Returns a VARIANT, while setPreference (id 101) takes the value as a string. A value
        /// read here may therefore not be the same type as the one written there.
        /// </summary>
        [DispId(67)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object getPreference([In] [MarshalAs(UnmanagedType.BStr)] string pref);

        /// <summary>
        /// Takes one BSTR and one int and returns nothing.
        /// </summary>
        [DispId(68)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void internalLicensing([In] [MarshalAs(UnmanagedType.BStr)] string __MIDL__IModelCenter0000, int __MIDL__IModelCenter0001);

        [DispId(69)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string getModelCenterPath();

        /// <summary>
        /// x and y go in as ints along with the screen flag. tx and ty are ref VARIANTs, so the
        /// server writes results into the caller's variables, which come back as boxed values.
        /// </summary>
        [DispId(70)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void transformAVPoint(int x, int y, [In] bool screen, [MarshalAs(UnmanagedType.Struct)] ref object tx, [MarshalAs(UnmanagedType.Struct)] ref object ty);

        /// <summary>
        /// getDataExplorer and getDataCollector (id 73) both select by an int index and return an
        /// IDispatch.
        /// </summary>
        [DispId(71)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object getDataExplorer(int index);

        [DispId(73)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object getDataCollector(int index);

        [DispId(74)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object parallelInstance();

        [DispId(75)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object getLogger();

        [DispId(76)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object unAssociatedInstance();

        /// <summary>
        /// Extends createPlugInFrame (id 42) with two more optional VARIANTs, minimumHeight and
        /// minimumWidth. Arguments bind by position, so their order must match the server's.
        /// </summary>
        [DispId(77)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        int createPlugInFrame2([In] [MarshalAs(UnmanagedType.BStr)] string name, [In] [MarshalAs(UnmanagedType.BStr)] string title, [In] [MarshalAs(UnmanagedType.BStr)] string reserved, [In] [MarshalAs(UnmanagedType.IDispatch)] object plugIn, [Optional] [In] [MarshalAs(UnmanagedType.Struct)] object showFavorites, [Optional] [In] [MarshalAs(UnmanagedType.Struct)] object defaultHeight, [Optional] [In] [MarshalAs(UnmanagedType.Struct)] object defaultWidth, [Optional] [In] [MarshalAs(UnmanagedType.Struct)] object minimumHeight, [Optional] [In] [MarshalAs(UnmanagedType.Struct)] object minimumWidth);

        /// <summary>
        /// A single required bool and no result.
        /// </summary>
        [DispId(78)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void configureLogging(bool enableLogging);

        /// <summary>
        /// index is an optional VARIANT, while component and parent are required names.
        /// </summary>
        [DispId(79)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void moveComponent([In] [MarshalAs(UnmanagedType.BStr)] string component, [In] [MarshalAs(UnmanagedType.BStr)] string parent, [Optional] [In] [MarshalAs(UnmanagedType.Struct)] object index);

        [DispId(80)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void setXMLExtension([In] [MarshalAs(UnmanagedType.BStr)] string xml);

        /// <summary>
        /// setXMLExtension takes a whole XML string, while getXMLExtension takes a node name, an
        /// attribute name and an attribute value and returns a BSTR.
        /// </summary>
        [DispId(81)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string getXMLExtension([In] [MarshalAs(UnmanagedType.BStr)] string nodeName, [In] [MarshalAs(UnmanagedType.BStr)] string attributeName, [In] [MarshalAs(UnmanagedType.BStr)] string attributeValue);

        /// <summary>
        /// style crosses as its int value; for example, ASSEMBLY_STYLE_CLASSIC sends 100. width and
        /// height are optional VARIANTs.
        /// </summary>
        [DispId(83)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void setAssemblyStyle([In] [MarshalAs(UnmanagedType.BStr)] string assemblyName, [In] AssemblyStyle style, [Optional] [In] [MarshalAs(UnmanagedType.Struct)] object width, [Optional] [In] [MarshalAs(UnmanagedType.Struct)] object height);

        /// <summary>
        /// Returns the style as the enum and writes width and height back through ref ints. C#
        /// requires both variables to be assigned before the call.
        /// </summary>
        [DispId(84)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        AssemblyStyle getAssemblyStyle([In] [MarshalAs(UnmanagedType.BStr)] string assemblyName, ref int width, ref int height);

        [DispId(85)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object getAssembly([In] [MarshalAs(UnmanagedType.BStr)] string name);

        [DispId(86)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object createAndInitComponent([In] [MarshalAs(UnmanagedType.BStr)] string serverPath, [In] [MarshalAs(UnmanagedType.BStr)] string name, [In] [MarshalAs(UnmanagedType.BStr)] string parent, [In] [MarshalAs(UnmanagedType.BStr)] string initString, [Optional] [In] [MarshalAs(UnmanagedType.Struct)] object xPos, [Optional] [In] [MarshalAs(UnmanagedType.Struct)] object yPos);

        [DispId(87)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string getLicensingPath();

        /// <summary>
        /// The macro text and its language are read and written as separate BSTR pairs, keyed by
        /// macro name.
        /// </summary>
        [DispId(89)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string getMacroScript([In] [MarshalAs(UnmanagedType.BStr)] string macroName);

        [DispId(90)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void setMacroScript([In] [MarshalAs(UnmanagedType.BStr)] string macroName, [In] [MarshalAs(UnmanagedType.BStr)] string script);

        [DispId(91)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string getMacroScriptLanguage([In] [MarshalAs(UnmanagedType.BStr)] string macroName);

        [DispId(92)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void setMacroScriptLanguage([In] [MarshalAs(UnmanagedType.BStr)] string macroName, [In] [MarshalAs(UnmanagedType.BStr)] string language);

        /// <summary>
        /// isAppMacro is a required bool alongside the macro name.
        /// </summary>
        [DispId(93)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void addNewMacro([In] [MarshalAs(UnmanagedType.BStr)] string macroName, bool isAppMacro);

        [DispId(94)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void launchMacroEditor([In] [MarshalAs(UnmanagedType.BStr)] string macroName);

        /// <summary>
        /// showDialogs is optional, so startGUIMode() is a valid call.
        /// </summary>
        [DispId(95)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void startGUIMode([Optional] [In] [MarshalAs(UnmanagedType.Struct)] object showDialogs);

        /// <summary>
        /// Units are listed by count and index. getNumUnitCategories and getUnitCategoryName(index)
        /// list the categories, and getNumUnits(category) and getUnitName(category, index) list the
        /// units within one category.
        /// </summary>
        [DispId(96)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        int getNumUnitCategories();

        [DispId(97)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string getUnitCategoryName(int index);

        [DispId(98)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        int getNumUnits([In] [MarshalAs(UnmanagedType.BStr)] string category);

        [DispId(99)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string getUnitName([In] [MarshalAs(UnmanagedType.BStr)] string category, int index);

        /// <summary>
        /// Same arguments as launchTradeStudy (id 41), but this call returns an IDispatch, while
        /// launchTradeStudy returns nothing.
        /// </summary>
        [DispId(100)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object createTradeStudy([In] [MarshalAs(UnmanagedType.BStr)] string type, [Optional] [In] [MarshalAs(UnmanagedType.Struct)] object setup);

        [DispId(101)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void setPreference([In] [MarshalAs(UnmanagedType.BStr)] string pref, [In] [MarshalAs(UnmanagedType.BStr)] string value);

        [DispId(103)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object getNetworkLocations();

        /// <summary>
        /// The VersionStatus argument crosses as its integer value. saveVersionedModelAs (id 105)
        /// adds a file name before it.
        /// </summary>
        [DispId(104)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void saveVersionedModel([In] VersionStatus VersionStatus, [In] [MarshalAs(UnmanagedType.BStr)] string checkinMessage);

        [DispId(105)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void saveVersionedModelAs([In] [MarshalAs(UnmanagedType.BStr)] string fileName, [In] VersionStatus VersionStatus, [In] [MarshalAs(UnmanagedType.BStr)] string checkinMessage);

        [DispId(106)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object getVariableMetaData([In] [MarshalAs(UnmanagedType.BStr)] string name);

        [DispId(107)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void dumpComDebug();

        /// <summary>
        /// Only title is required. filters, initialUri and hwnd are optional VARIANTs, and the
        /// chosen path comes back as a BSTR.
        /// </summary>
        [DispId(108)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string showFileBrowseDialog([In] [MarshalAs(UnmanagedType.BStr)] string title, [Optional] [In] [MarshalAs(UnmanagedType.Struct)] object filters, [Optional] [In] [MarshalAs(UnmanagedType.Struct)] object initialUri, [Optional] [In] [MarshalAs(UnmanagedType.Struct)] object hwnd);

        /// <summary>
        /// selectedFilter is a ref int, so the caller's value goes in and the server's choice comes
        /// back in the same variable. initialFilename is optional and sits before filters.
        /// </summary>
        [DispId(115)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string showFileSaveDialog([In] [MarshalAs(UnmanagedType.BStr)] string title, ref int selectedFilter, [Optional] [In] [MarshalAs(UnmanagedType.Struct)] object initialFilename, [Optional] [In] [MarshalAs(UnmanagedType.Struct)] object filters, [Optional] [In] [MarshalAs(UnmanagedType.Struct)] object initialUri, [Optional] [In] [MarshalAs(UnmanagedType.Struct)] object hwnd);

        /// <summary>
        /// callback crosses as IDispatch, so a managed object passed here is exposed to the server
        /// through a COM callable wrapper.
        /// </summary>
        [DispId(109)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void setLoginCallback([In] [MarshalAs(UnmanagedType.IDispatch)] object callback);

        [DispId(110)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object createDataHistoryVariable();

        [DispId(111)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool getRunOnlyMode();

        /// <summary>
        /// getRunOnlyMode (id 111) and setRunOnlyMode (id 112) read and write the same flag as a
        /// bool.
        /// </summary>
        [DispId(112)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void setRunOnlyMode(bool shouldBeInRunOnly);

        [DispId(113)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object createDataExplorer([In] [MarshalAs(UnmanagedType.BStr)] string tradeStudyType, [In] [MarshalAs(UnmanagedType.BStr)] string setup);

        [DispId(114)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object getFileSystemInfo([In] [MarshalAs(UnmanagedType.BStr)] string url);

        /// <summary>
        /// The server's SAFEARRAY of BSTR is converted to a managed string array.
        /// </summary>
        [DispId(116)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_BSTR)]
        string[] getTradeStudyFilters();

        /// <summary>
        /// format is a plain int and dataExplorer crosses as IDispatch.
        /// </summary>
        [DispId(117)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void saveTradeStudy([In] [MarshalAs(UnmanagedType.BStr)] string uri, int format, [In] [MarshalAs(UnmanagedType.IDispatch)] object dataExplorer);

        /// <summary>
        /// Both this call and launchDataCollectorPlugIn take the explorer as an IDispatch
        /// reference, not as a name or an index.
        /// </summary>
        [DispId(118)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object getDataCollectorForDataExplorer([In] [MarshalAs(UnmanagedType.IDispatch)] object dataExplorer);

        [DispId(119)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void launchDataCollectorPlugIn([In] [MarshalAs(UnmanagedType.BStr)] string plugInName, [In] [MarshalAs(UnmanagedType.IDispatch)] object dataExplorer);

        /// <summary>
        /// Returns a bool, unlike loadFile, which returns nothing.
        /// </summary>
        [DispId(120)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool guiLoadFile([In] [MarshalAs(UnmanagedType.BStr)] string fileName);

        [DispId(121)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void guiSaveModel();

        /// <summary>The folder of the model that is open, and the full path of the application.</summary>
        string modelDirectory { [return: MarshalAs(UnmanagedType.BStr)] get; }
        /// <summary>
        /// Both properties are read-only and return a BSTR that is converted to a managed string.
        /// </summary>
        string appFullPath { [return: MarshalAs(UnmanagedType.BStr)] get; }
    }
}
