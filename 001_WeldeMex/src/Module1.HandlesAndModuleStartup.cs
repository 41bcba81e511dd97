/*
 * Provides module startup and teardown steps plus thin helpers that pointer-based code calls.
 * Managed objects such as listener lists, sessions, event delegates and error strings are reached
 * from native structs through a GCHandle's IntPtr stored in the struct's first pointer-sized word.
 * StartNativeModule adds to hmh and records a stage message; on failure it undoes that count
 * through HandleUnloadFailure and raises ModuleLoadException with the last message. OnUnloadEvent
 * performs the same decrement once, gated by exitHandlerArmed and exitCallbackState. A
 * reference-counted lock object is taken before the unmanaged exit lists are set up.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Runtime.ConstrainedExecution;
using System.Runtime.InteropServices;
using System.Security;
using System.Threading;
using static f;
using std;
using WeldeMex.Aceit.AceEngine;

#pragma warning disable 0169, 0659, 1591, 1573

internal partial class Module1
{
    /// <summary>
    /// Gate for OnUnloadEvent: Interlocked.Exchange moves it from 0 to 1 on the first qualifying
    /// unload, so later events skip the exit path until ResetExitState stores 0 again.
    /// FixedAddressValueType keeps each of these static fields at one address, so pointers taken to
    /// them stay valid.
    /// </summary>
    [FixedAddressValueType]
    internal static unsafe int exitCallbackState;

    /// <summary>
    /// The progress fields are only written here by the Reset methods, which set
    /// Progress.NotStarted.
    /// </summary>
    [FixedAddressValueType]
    internal static unsafe Progress progressFirst;

    [FixedAddressValueType]
    internal static unsafe Progress progressSecond;

    /// <summary>
    /// OnUnloadEvent does nothing while this is 0; ResetHandlerArmed writes 0.
    /// </summary>
    [FixedAddressValueType]
    internal static unsafe int exitHandlerArmed;

    [FixedAddressValueType]
    internal static unsafe bool startupPending;

    [FixedAddressValueType]
    internal static unsafe Progress progressThird;

    [FixedAddressValueType]
    internal static unsafe Progress progressFourth;

    /// <summary>
    /// End of the app-domain exit list. _initatexit_app_domain sets it equal to the begin pointer,
    /// so a fresh list holds no entries. Both fields hold values returned by EncodePointer rather
    /// than raw addresses.
    /// </summary>
    [FixedAddressValueType]
    internal static unsafe delegate*<void>* __onexitend_app_domain;

    /// <summary>
    /// Null means no managed value is recorded: GetManagedValue then returns null, and
    /// SetManagedValue clears this field first.
    /// </summary>
    [FixedAddressValueType]
    internal static unsafe void* managedHandle;

    /// <summary>
    /// Counts EnsureLockObject calls not yet matched by DecrementLockCount; ReleaseLockObject runs when it drops
    /// back to zero.
    /// </summary>
    [FixedAddressValueType]
    internal static unsafe int handleRefCount;

    /// <summary>
    /// Capacity of the app-domain exit list in entries. It is set to 32 together with a 256-byte
    /// block, which gives 8 bytes per function-pointer slot.
    /// </summary>
    [FixedAddressValueType]
    internal static unsafe ulong __exit_list_size_app_domain;

    [FixedAddressValueType]
    internal static unsafe delegate*<void>* __onexitbegin_app_domain;

    /// <summary>
    /// Windows EncodePointer. A pointer stored through it must go through DecodePointer before use,
    /// because the encoded value is not a usable address.
    /// </summary>
    [DllImport("KERNEL32.dll", EntryPoint="EncodePointer")]
    [SuppressUnmanagedCodeSecurity]
    [SecurityCritical]
    [ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
    public static extern unsafe void* EncodePointer(void* _Ptr);


    /// <summary>
    /// Native director actions. The session activity wrappers below call these first and notify
    /// listeners afterwards.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static unsafe extern void DirectorDo(TActivityDirector* director, TActivityDirector.TAction* action);


    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static unsafe extern void DirectorUndo(TActivityDirector* director, TActivityDirector.TAction* action);


    [MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
    [SuppressUnmanagedCodeSecurity]
    internal static unsafe extern void DirectorRedo(TActivityDirector* director, TActivityDirector.TAction* action);


    /// <summary>
    /// CRT _cexit runs the registered exit-time cleanup without ending the process. ExitCallback
    /// calls it only while hmj is set.
    /// </summary>
    [MethodImpl(MethodImplOptions.Unmanaged)]
    [DllImport("msvcrt", CallingConvention=CallingConvention.Cdecl, EntryPoint="_cexit", ExactSpelling=false, SetLastError=true)]
    [SuppressUnmanagedCodeSecurity]
    internal static extern void _cexit();

    /// <summary>
    /// The percent, iteration, row and row-case progress callbacks accept their arguments and
    /// ignore them.
    /// </summary>
    internal static unsafe void OnProgressPercent(TExecutiveProgressDialog* self, int PercentComplete)
    {
    }

    internal static unsafe void OnProgressIteration(TExecutiveProgressDialog* self, int Iteration)
    {
    }

    /// <summary>
    /// Returns -1 for every error code and row, without reading either.
    /// </summary>
    internal static unsafe int OnProgressError(TExecutiveProgressDialog* self, int Error, int Row)
    {
        return -1;
    }

    internal static unsafe void OnProgressRow(TExecutiveProgressDialog* self, int Row)
    {
    }

    internal static unsafe void OnProgressRowCase(TExecutiveProgressDialog* self, int Row, int CaseID)
    {
    }

    /// <summary>
    /// mvv runs on every call, and bit 0 of flags alone decides whether delete is also called with
    /// size 64. For example, flags 1 calls both, while flags 2 calls only mvv. The incoming pointer
    /// is returned in either case.
    /// </summary>
    internal static unsafe void* DestroyEventFunction(SessionEventFunction* self, uint flags)
    {
        mvv(self);
        if ((flags & 1u) != 0u)
        {
            delete(self, 64u);
        }
        return self;
    }

    internal static unsafe void ExecuteSessionActivity(TSessionActivities* self, TActivityDirector.TAction* Event)
    {
        // DirectorDo must return before NotifySessionListeners runs, so listeners see the state
        // after the action. If DirectorDo throws, no notification is sent.
        DirectorDo((TActivityDirector*)self, Event);
        NotifySessionListeners(self, Event, ActionDirectionEnum.Do);
    }

    internal static unsafe void UndoSessionActivity(TSessionActivities* self, TActivityDirector.TAction* Event)
    {
        // Same order as ExecuteSessionActivity, with Undo reported as the direction.
        DirectorUndo((TActivityDirector*)self, Event);
        NotifySessionListeners(self, Event, ActionDirectionEnum.Undo);
    }

    internal static unsafe void RedoSessionActivity(TSessionActivities* self, TActivityDirector.TAction* Event)
    {
        // Same order again, with Redo reported as the direction.
        DirectorRedo((TActivityDirector*)self, Event);
        NotifySessionListeners(self, Event, ActionDirectionEnum.Redo);
    }


    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool NotEqualIterators(amh* self, amh* _Right)
    {
        // Iterators compare only by the node pointer in their first word, so two iterators on the
        // same node count as equal.
        return (*(void**)self != *(void**)_Right ? (byte)1 : (byte)0) != 0;
    }

    [SecuritySafeCritical]
    internal static unsafe List<IListener> GetListFromHandle(GcHandleHolder* holder)
    {
        // The holder's first pointer-sized word stores the GCHandle's IntPtr. Casting a zero
        // IntPtr to GCHandle throws InvalidOperationException, so AllocListHandle has to run
        // before any read.
        nint value = (nint)(*(void**)holder);
        GCHandle gCHandle = (GCHandle)value;
        return (List<IListener>)gCHandle.Target;
    }

    [SecuritySafeCritical]
    internal static unsafe List<IListener> ReadListHandle(GcHandleHolder* holder)
    {
        // Performs exactly the same read as GetListFromHandle.
        nint value = (nint)(*(void**)holder);
        GCHandle gCHandle = (GCHandle)value;
        return (List<IListener>)gCHandle.Target;
    }

    [SecurityCritical]
    [DebuggerStepThrough]
    internal static unsafe GcHandleHolder* SetListHandle(GcHandleHolder* holder, List<IListener> t)
    {
        // Replaces the handle's target in place; the handle itself is neither freed nor
        // reallocated.
        nint value = (nint)(*(void**)holder);
        GCHandle gCHandle = (GCHandle)value;
        gCHandle.Target = t;
        return holder;
    }

    [DebuggerStepThrough]
    [SecuritySafeCritical]
    internal static unsafe GcHandleHolder* AllocListHandle(GcHandleHolder* holder)
    {
        // Allocates a normal handle with no target, so reads return null until SetListHandle
        // assigns a list.
        nint intPtr = (nint)GCHandle.Alloc(null);
        *(void**)holder = intPtr.ToPointer();
        return holder;
    }

    [SecuritySafeCritical]
    internal static unsafe Session GetSessionFromHandle(ThGcHandleHolder* holder)
    {
        // Uses the same first-word handle layout as the list holder, and a holder whose word is
        // zero throws InvalidOperationException here.
        nint value = (nint)(*(void**)holder);
        GCHandle gCHandle = (GCHandle)value;
        return (Session)gCHandle.Target;
    }

    [SecurityCritical]
    [DebuggerStepThrough]
    internal static unsafe ThGcHandleHolder* SetSessionHandle(ThGcHandleHolder* holder, Session t)
    {
        nint value = (nint)(*(void**)holder);
        GCHandle gCHandle = (GCHandle)value;
        gCHandle.Target = t;
        return holder;
    }

    [DebuggerStepThrough]
    [SecuritySafeCritical]
    internal static unsafe ThGcHandleHolder* AllocSessionHandle(ThGcHandleHolder* holder)
    {
        // Like AllocListHandle, the slot gets a handle with a null target that SetSessionHandle
        // fills in later.
        nint intPtr = (nint)GCHandle.Alloc(null);
        *(void**)holder = intPtr.ToPointer();
        return holder;
    }

    [SecuritySafeCritical]
    internal static unsafe SessionEventDelegate GetDelegateFromHandle(mb* holder)
    {
        nint value = (nint)(*(void**)holder);
        GCHandle gCHandle = (GCHandle)value;
        return (SessionEventDelegate)gCHandle.Target;
    }

    [DebuggerStepThrough]
    [SecurityCritical]
    internal static unsafe void FreeDelegateHandle(mb* holder)
    {
        // Frees the handle and zeroes the slot. A later GetDelegateFromHandle or
        // FreeDelegateHandle on this holder then throws instead of reaching a freed handle.
        nint value = (nint)(*(void**)holder);
        GCHandle gCHandle = (GCHandle)value;
        gCHandle.Free();
        *(void**)holder = null;
    }

    internal static unsafe mb* SetDelegateHandle(mb* holder, SessionEventDelegate t)
    {
        // Unlike the list and session holders, the handle is allocated with the delegate already
        // as its target. Any handle already in the slot is overwritten rather than freed, and
        // FreeDelegateHandle is the matching release.
        nint intPtr = (nint)GCHandle.Alloc(t);
        *(void**)holder = intPtr.ToPointer();
        return holder;
    }

    /// <summary>
    /// Stores myi's result as the iterator's node pointer.
    /// </summary>
    internal static unsafe ami* InitNodeFromKey(zl* self, ami* result, NodeHeadPointer* _Keyval)
    {
        *(void**)result = myi(self, _Keyval);
        return result;
    }

    internal static unsafe ami* CopyIterator(zl* self, ami* result)
    {
        *(void**)result = *(void**)self;
        return result;
    }

    /// <summary>
    /// The list argument is ignored; only the node pointer is stored.
    /// </summary>
    internal static unsafe ami* InitIteratorNode(ami* self, ro* node, rl* list)
    {
        *(void**)self = node;
        return self;
    }

    internal static unsafe amh* InitIteratorNodeAmh(amh* self, ro* node, rl* list)
    {
        *(void**)self = node;
        return self;
    }


    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool IteratorEquals(amh* self, amh* _Right)
    {
        return (*(void**)self == *(void**)_Right ? (byte)1 : (byte)0) != 0;
    }

    internal static unsafe amj* InitIteratorList(amj* self, ro* _Pnode, rl* _Plist)
    {
        *(void**)self = _Pnode;
        return self;
    }

    internal static unsafe rr* GetIteratorNode(amf* self)
    {
        return (rr*)*(void**)self;
    }

    internal static unsafe rr* DerefIterator(rr** _It)
    {
        return (rr*)*(void**)_It;
    }

    internal static unsafe void DestroyIteratorBase(amm* self)
    {
        lmc((aab*)self);
    }

    internal static unsafe ulong GetMaxSize(zl* self)
    {
        // Returns the same constant for every instance, without reading self.
        return 256204778801521550uL;
    }

    internal static unsafe ulong GetMaxSizeRk(rk* node)
    {
        return 256204778801521550uL;
    }

    internal static unsafe sbyte** PassThroughArg(sbyte** _Arg)
    {
        return _Arg;
    }

    internal static unsafe amo* AssignTupleFrom(amo* self, NodeHeadPointer* value)
    {
        *(void**)self = value;
        return self;
    }

    internal static unsafe void ValidateRange(rr** _First, rr** _Last)
    {
    }

    internal static unsafe NodeHeadPointer* CastToNode(rr* _Val)
    {
        return (NodeHeadPointer*)_Val;
    }

    internal static unsafe NodeHeadPointer* CastNodeFromValue(rr* _Val)
    {
        return (NodeHeadPointer*)_Val;
    }

    internal static unsafe amo* AssignThisArg(amo* self, NodeHeadPointer* _This_arg)
    {
        *(void**)self = _This_arg;
        return self;
    }

    internal static unsafe amo* ReturnSameArg(amo* _Arg)
    {
        return _Arg;
    }

    internal static unsafe ro** PassThroughRefArg(ro** _Arg)
    {
        return _Arg;
    }

    internal static unsafe rr* PassThroughNode(rr* _Arg)
    {
        return _Arg;
    }

    internal static unsafe amo* AssignExactArgs(amo* self, _Exact_args_t exactArgs, NodeHeadPointer* _This_arg)
    {
        *(void**)self = _This_arg;
        return self;
    }

    internal static unsafe ams* AssignArg(ams* self, NodeHeadPointer* _Arg)
    {
        *(void**)self = _Arg;
        return self;
    }

    internal static unsafe NodeHeadPointer* GetTupleValue(amo* _Tuple)
    {
        return (NodeHeadPointer*)*(void**)_Tuple;
    }

    internal static unsafe amo* PassThroughTuple(amo* _Arg)
    {
        return _Arg;
    }

    /// <summary>
    /// Placement form: it returns the given storage unchanged and ignores size, so the caller keeps
    /// ownership of that memory.
    /// </summary>
    internal static unsafe void* PlacementNew(ulong size, void* _Where, h.__clr_placement_new_t placement)
    {
        return _Where;
    }

    /// <summary>
    /// Writes jou's result, computed from the same memory viewed as rk, into self's first word.
    /// </summary>
    internal static unsafe void InitNodeFromList(zl* self)
    {
        *(void**)self = jou((rk*)self);
    }

    internal static unsafe long GetCurrentTime(long* _Time)
    {
        // _time64 returns seconds since the Unix epoch and also writes that value to _Time when
        // _Time is non-null.
        return _time64(_Time);
    }

    internal static unsafe EQ_TOKEN* GetTokenFromHandle(RawRecordZ* holder)
    {
        return (EQ_TOKEN*)*(void**)holder;
    }

    internal static unsafe TTokenList* GetTokenListFromHandle(HyperlinkRef* holder)
    {
        return (TTokenList*)*(void**)holder;
    }

    [ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
    [SecurityCritical]
    internal static unsafe void __ehvec_dtor(void* ptr, ulong size, int count, delegate*<void*, void> destructor)
    {
        // Widens count to ulong and forwards the call to the ulong overload.
        __ehvec_dtor(ptr, size, (ulong)count, destructor);
    }


    internal static void ThrowNestedException(Exception innerException, Exception nestedException)
    {
        // Always throws. The message marks this as a second exception raised while handling the
        // first, and both exceptions are kept.
        throw new ModuleLoadExceptionHandlerException($"A nested exception occurred after the primary exception that caused the C++ module to fail to load.\n", innerException, nestedException);
    }


    internal static void ThrowModuleLoadException(string errorMessage)
    {
        throw new ModuleLoadException(errorMessage);
    }


    internal static void ThrowModuleLoadException(string errorMessage, Exception innerException)
    {
        throw new ModuleLoadException(errorMessage, innerException);
    }

    internal static void RegisterUnloadHandler(EventHandler handler)
    {
        // Adds the handler to ModuleUninitializer's handler list.
        ModuleUninitializer._ModuleUninitializer.AddHandler(handler);
    }


    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool __scrt_is_safe_for_managed_code()
    {
        // Reasons 0 and 1 report false, and every other value reports true.
        switch (__scrt_native_dllmain_reason)
        {
            case 0:
            case 1:
                return false;
        }
        return true;
    }


    [SecuritySafeCritical]
    internal static unsafe int KeepAliveCookie(void* cookie)
    {
        // The cookie is not read, and the method always returns 0.
        GC.KeepAlive(int.MaxValue);
        return 0;
    }


    [SecuritySafeCritical]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool ShouldRunExitCleanup()
    {
        // && binds tighter than ||. The result is true when ndc() holds with hmg false, or when
        // ndd() holds with hmm false and native startup is uninitialized. ndd is not called when
        // the first pair already holds.
        return ((ndc() && hmg == false || ndd() && hmm == false && __scrt_current_native_startup_state == __scrt_native_startup_state.uninitialized) ? 1 : 0) != 0;
    }


    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool IsInitialized()
    {
        return hme;
    }

    internal static void ResetHandlerArmed()
    {
        exitHandlerArmed = 0;
    }

    internal static void ResetExitState()
    {
        exitCallbackState = 0;
    }

    internal static void ResetStartupPending()
    {
        startupPending = false;
    }

    internal static void ResetProgressThird()
    {
        progressThird = Progress.NotStarted;
    }

    internal static void ResetProgressFirst()
    {
        progressFirst = Progress.NotStarted;
    }

    internal static void ResetProgressFourth()
    {
        progressFourth = Progress.NotStarted;
    }

    internal static void ResetProgressSecond()
    {
        progressSecond = Progress.NotStarted;
    }

    [SecuritySafeCritical]
    internal static unsafe void FailAppDomainInit(LanguageSupport* support)
    {
        // The message is stored before ndg runs. If ndg throws and a handler reads
        // GetErrorMessage, it reports this stage.
        SetErrorMessage((anj*)support, "The C++ module failed to load while attempting to initialize the default appdomain.\n");
        ndg();
    }

    [DebuggerStepThrough]
    [SecurityCritical]
    internal static unsafe void FailUnloadRegistration(LanguageSupport* support)
    {
        // The stage message is recorded before OnUnloadEvent is registered, so a failure during
        // registration is reported with it.
        SetErrorMessage((anj*)support, "The C++ module failed to load during registration for the unload events.\n");
        RegisterUnloadHandler(new EventHandler(OnUnloadEvent));
    }

    [SecurityCritical]
    internal static void InvokeAppExit()
    {
        _app_exit_callback();
    }

    [SecurityCritical]
    internal static unsafe int ExitCallback(void* cookie)
    {
        // hmg is cleared after _exit_callback. _cexit runs only while hmj is set, and clearing hmj
        // afterwards stops a repeat call from running it twice. The same step resets native
        // startup to uninitialized.
        _exit_callback();
        hmg = false;
        if (hmj)
        {
            _cexit();
            __scrt_current_native_startup_state = __scrt_native_startup_state.uninitialized;
            hmj = false;
        }
        hmm = false;
        return 0;
    }

    [SecurityCritical]
    [PrePrepareMethod]
    [ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
    internal static void OnUnloadEvent(object sender, EventArgs e)
    {
        // Proceeds only when the handler is armed and this call is the first to swap
        // exitCallbackState from 0 to 1. Repeated or concurrent unload events therefore run the
        // body once.
        if (exitHandlerArmed != 0 && Interlocked.Exchange(ref exitCallbackState, 1) == 0)
        {
            // The decrement result is captured before InvokeAppExit, and ndx runs only when hmh
            // reaches zero. For example, with hmh at 1 from StartNativeModule, this call takes it
            // to 0 and ndx runs.
            bool flag = Interlocked.Decrement(ref hmh) == 0;
            InvokeAppExit();
            if (flag)
            {
                ndx();
            }
        }
    }

    [SecurityCritical]
    [DebuggerStepThrough]
    [ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
    internal static unsafe void HandleUnloadFailure(LanguageSupport* support, Exception innerException)
    {
        try
        {
            // Undoes StartNativeModule's increment with the same steps as OnUnloadEvent, but
            // without the armed or once-only gating.
            bool flag = Interlocked.Decrement(ref hmh) == 0;
            InvokeAppExit();
            if (flag)
            {
                ndx();
            }
        }
        catch (Exception nestedException)
        {
            // A failure during cleanup is rethrown with both exceptions kept. The untyped catch
            // below covers anything thrown that is not an Exception and passes null as the nested
            // one.
            ThrowNestedException(innerException, nestedException);
        }
        catch
        {
            ThrowNestedException(innerException, null);
        }
    }

    [SecurityCritical]
    internal static unsafe LanguageSupport* AllocErrorHandle(LanguageSupport* support)
    {
        AllocErrorHandleValue((anj*)support);
        return support;
    }

    [SecurityCritical]
    internal static unsafe void FreeHandle(LanguageSupport* support)
    {
        FreeErrorHandle((anj*)support);
    }

    [SecurityCritical]
    [ReliabilityContract(Consistency.WillNotCorruptState, Cer.Success)]
    [DebuggerStepThrough]
    internal static unsafe void StartNativeModule(LanguageSupport* support)
    {
        bool flag = false;
        System.Runtime.CompilerServices.RuntimeHelpers.PrepareConstrainedRegions();
        try
        {
            // This stage message is reported if anything below throws before a later stage
            // replaces it.
            SetErrorMessage((anj*)support, "The C++ module failed to load.\n");
            System.Runtime.CompilerServices.RuntimeHelpers.PrepareConstrainedRegions();
            // The increment sits in the finally block of a constrained region so it cannot be
            // interrupted partway. flag records whether it happened, and the handlers undo the
            // count only when it did.
            try
            {
            }
            finally
            {
                Interlocked.Increment(ref hmh);
                flag = true;
            }
            // ndu performs the remaining startup work using support.
            ndu(support);
        }
        catch (Exception ex)
        {
            if (flag)
            {
                HandleUnloadFailure(support, ex);
            }
            // HandleUnloadFailure can itself throw a nested-exception error, and in that case this
            // ModuleLoadException is never raised.
            ThrowModuleLoadException(GetErrorMessage((anj*)support), ex);
        }
        catch
        {
            if (flag)
            {
                HandleUnloadFailure(support, null);
            }
            // A throw that is not an Exception gets the same cleanup and message, with no inner
            // exception.
            ThrowModuleLoadException(GetErrorMessage((anj*)support), null);
        }
    }

    [SecuritySafeCritical]
    internal static unsafe string GetErrorMessage(anj* holder)
    {
        // Error strings use the same first-word GCHandle layout as the other holders.
        nint value = (nint)(*(void**)holder);
        GCHandle gCHandle = (GCHandle)value;
        return (string)gCHandle.Target;
    }

    [SecurityCritical]
    [DebuggerStepThrough]
    internal static unsafe anj* SetErrorMessage(anj* holder, string t)
    {
        nint value = (nint)(*(void**)holder);
        GCHandle gCHandle = (GCHandle)value;
        gCHandle.Target = t;
        return holder;
    }

    [SecurityCritical]
    [DebuggerStepThrough]
    internal static unsafe void FreeErrorHandle(anj* holder)
    {
        nint value = (nint)(*(void**)holder);
        GCHandle gCHandle = (GCHandle)value;
        // The slot is zeroed after freeing, so a later read throws rather than reaching a freed
        // handle.
        gCHandle.Free();
        *(void**)holder = null;
    }

    [DebuggerStepThrough]
    [SecuritySafeCritical]
    internal static unsafe anj* AllocErrorHandleValue(anj* holder)
    {
        nint intPtr = (nint)GCHandle.Alloc(null);
        *(void**)holder = intPtr.ToPointer();
        return holder;
    }

    [SecurityCritical]
    [DebuggerStepThrough]
    internal static unsafe ValueType GetManagedValue()
    {
        if (managedHandle != null)
        {
            nint value = (nint)managedHandle;
            // Returns a boxed GCHandle built from managedHandle, not that handle's target.
            return (ValueType)GCHandle.FromIntPtr(value);
        }
        return null;
    }

    [SecurityCritical]
    [DebuggerStepThrough]
    internal static unsafe void SetManagedValue(object value)
    {
        // managedHandle is cleared before nej receives the value.
        managedHandle = null;
        nej(value);
    }

    [DebuggerStepThrough]
    [SecurityCritical]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool HasLockObject()
    {
        return GetLockObject() != null;
    }

    [DebuggerStepThrough]
    [SecurityCritical]
    internal static void EnsureLockObject()
    {
        // When no lock object exists, a new one is created and the count restarts at 0, so an old
        // count cannot carry over. For example, the first call leaves 1 and a second leaves 2; two
        // DecrementLockCount calls then bring it back to 0.
        if (!HasLockObject())
        {
            SetManagedValue(new object());
            handleRefCount = 0;
        }
        handleRefCount++;
    }

    [DebuggerStepThrough]
    [SecurityCritical]
    internal static void DecrementLockCount()
    {
        handleRefCount--;
        if (handleRefCount == 0)
        {
            ReleaseLockObject();
        }
    }

    [SecurityCritical]
    [DebuggerStepThrough]
    internal static void EnterLock()
    {
        // Monitor.Enter throws ArgumentNullException when there is no lock object; TryEnterLock
        // checks HasLockObject first to avoid that.
        Monitor.Enter(GetLockObject());
    }

    [DebuggerStepThrough]
    [SecurityCritical]
    internal static void ExitLock()
    {
        Monitor.Exit(GetLockObject());
    }

    [DebuggerStepThrough]
    [SecurityCritical]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool TryEnterLock()
    {
        bool result = false;
        if (HasLockObject())
        {
            EnterLock();
            result = true;
        }
        return result;
    }

    [DebuggerStepThrough]
    [SecurityCritical]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool TryExitLock()
    {
        bool result = false;
        if (HasLockObject())
        {
            ExitLock();
            result = true;
        }
        return result;
    }

    [DebuggerStepThrough]
    [SecurityCritical]
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool TryInitLock()
    {
        // Takes a reference on the lock object, then reports whether it exists. The reference
        // stays held either way, and ReleaseLock is the matching call.
        EnsureLockObject();
        return HasLockObject();
    }

    [SecurityCritical]
    [DebuggerStepThrough]
    internal static void ReleaseLock()
    {
        DecrementLockCount();
    }

    [SecurityCritical]
    [DebuggerStepThrough]
    internal static unsafe int _initatexit_m()
    {
        bool flag = true;
        int result = default(int);
        if (((TryInitLock() == flag) ? 1 : 0) != 0)
        {
            // The 256 unmanaged bytes hold 32 slots of 8 bytes. hog and hok start equal so the
            // list is empty, and hoh records the capacity of 32. AllocHGlobal throws
            // OutOfMemoryException rather than returning zero.
            IntPtr intPtr = Marshal.AllocHGlobal(256);
            hog = (delegate*<void>*)EncodePointer(intPtr.ToPointer());
            hok = hog;
            hoh = 32uL;
            result = 1;
        }
        // Returns 0 only when TryInitLock reports that no lock object exists.
        return result;
    }

    [SecurityCritical]
    [DebuggerStepThrough]
    internal static unsafe int _initatexit_app_domain()
    {
        bool flag = true;
        if (((TryInitLock() == flag) ? 1 : 0) != 0)
        {
            // Same block and field layout as _initatexit_m, applied to the app-domain list.
            IntPtr intPtr = Marshal.AllocHGlobal(256);
            __onexitbegin_app_domain = (delegate*<void>*)EncodePointer(intPtr.ToPointer());
            __onexitend_app_domain = __onexitbegin_app_domain;
            __exit_list_size_app_domain = 32uL;
        }
        // Unlike _initatexit_m, this returns 1 whether or not the lock object was obtained.
        return 1;
    }

    [DebuggerStepThrough]
    internal static ModuleHandle GetModuleHandle()
    {
        // Module that contains ThisModule, used to resolve metadata tokens.
        return typeof(ThisModule).Module.ModuleHandle;
    }

    [DebuggerStepThrough]
    [SecurityCritical]
    internal static unsafe delegate*<void*> ResolveMethodPointer(delegate*<void*> methodToken)
    {
        nint functionPointer = default(nint);
        RuntimeMethodHandle runtimeMethodHandle = default(RuntimeMethodHandle);
        ModuleHandle moduleHandle = GetModuleHandle();
        // The pointer's value is treated as a metadata token and cast to int, so only its low 32
        // bits count. The resolved method's native entry point is what gets returned.
        runtimeMethodHandle = moduleHandle.ResolveMethodHandle((int)(nint)methodToken);
        functionPointer = runtimeMethodHandle.GetFunctionPointer();
        return (delegate*<void*>)functionPointer.ToPointer();
    }
}
