/*
 * Keeps managed ADO.NET and System.Data objects reachable from native code: each Init or
 * Begin/Execute method allocates a Normal GCHandle around an object or boxed value and stores the
 * handle's 64-bit value in the first eight bytes of a native holder. The typed getters turn those
 * bytes back into a GCHandle and cast its Target. The Free methods release the handle and zero the
 * slot. The Dispose*Pointer methods free the handle and then delete the native block. Alongside
 * this sit the module's load and unload bookkeeping (the message holder, the counter afc,
 * UnloadGuard and the exit callbacks), a reference-counted scope object used as a Monitor lock,
 * and the setup of native function-pointer exit lists.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Data.SqlTypes;
using System.Diagnostics;
using System.IO;
using System.Runtime.CompilerServices;
using System.Runtime.ConstrainedExecution;
using System.Runtime.InteropServices;
using System.Runtime.Serialization.Formatters.Binary;
using System.Security;
using System.Threading;

internal partial class Module1
{
	/// <summary>
	/// Set from 0 to 1 by Interlocked.Exchange in OnProcessUnload, so only the first caller after a
	/// reset does the unload work; ResetUnloadGuard puts it back to 0. FixedAddressValueType keeps
	/// every field here at one address, so native code can hold a pointer to it.
	/// </summary>
	[FixedAddressValueType]
	internal static int UnloadGuard;

	/// <summary>
	/// The Progress fields below are read by no method shown here; the Reset methods only set them
	/// back to NotStarted.
	/// </summary>
	[FixedAddressValueType]
	internal static c.Progress LoadProgress;

	[FixedAddressValueType]
	internal static c.Progress ExitProgress;

	/// <summary>
	/// OnProcessUnload does nothing while this is 0; ResetRefCount clears it, and nothing shown
	/// here sets it nonzero.
	/// </summary>
	[FixedAddressValueType]
	internal static int UnloadRequested;

	[FixedAddressValueType]
	internal static bool InitializedFlag;

	[FixedAddressValueType]
	internal static c.Progress StartupProgress;

	[FixedAddressValueType]
	internal static c.Progress ShutdownProgress;

	/// <summary>
	/// End of the app-domain exit list. _initatexit_app_domain gives it the same encoded value as
	/// the begin pointer, which marks an empty list.
	/// </summary>
	[FixedAddressValueType]
	internal static unsafe delegate*<void>* __onexitend_app_domain;

	/// <summary>
	/// Raw GCHandle value read by GetValueTypeHandleTarget; null means there is no handle.
	/// SetValueTypeHandleTarget clears it before calling azw.
	/// </summary>
	[FixedAddressValueType]
	internal static unsafe void* ValueHandlePointer;

	/// <summary>
	/// Counts AcquireScope calls not yet matched by ReleaseScope; IncrementScopeCount restarts it
	/// at 0 whenever no scope object exists.
	/// </summary>
	[FixedAddressValueType]
	internal static int ScopeRefCount;

	/// <summary>
	/// Capacity of the app-domain exit list in entries, not bytes: 256 bytes divided by 8-byte
	/// function pointers gives 32.
	/// </summary>
	[FixedAddressValueType]
	internal static ulong __exit_list_size_app_domain;

	[FixedAddressValueType]
	internal static unsafe delegate*<void>* __onexitbegin_app_domain;

	/// <summary>
	/// Each DllImport below binds the native export named in EntryPoint, so that export decides
	/// what a call does and the C# name is only a local alias. SetLastError on the later ones makes
	/// the runtime save the Win32 error after the call.
	/// </summary>
	[DllImport("KERNEL32.dll", EntryPoint = "DecodePointer")]
	[SecurityCritical]
	[SuppressUnmanagedCodeSecurity]
	[System.Runtime.ConstrainedExecution.ReliabilityContract(System.Runtime.ConstrainedExecution.Consistency.WillNotCorruptState, System.Runtime.ConstrainedExecution.Cer.Success)]
	public static extern unsafe void* DecodePointer(void* _Ptr);

	[DllImport("KERNEL32.dll", EntryPoint = "EncodePointer")]
	[SecurityCritical]
	[SuppressUnmanagedCodeSecurity]
	[System.Runtime.ConstrainedExecution.ReliabilityContract(System.Runtime.ConstrainedExecution.Consistency.WillNotCorruptState, System.Runtime.ConstrainedExecution.Cer.Success)]
	public static extern unsafe void* EncodePointer(void* _Ptr);

	/// <summary>
	/// Has no DllImport: MethodImplOptions.Unmanaged marks the body as unmanaged code in this
	/// image, not a named DLL export. The same holds for the other declarations that carry only
	/// MethodImpl.
	/// </summary>
	[STAThread]
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern uint wWinMainCRTStartup();

	[DllImport("MSVCR140.dll", EntryPoint = "calloc", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe void* calloc(ulong p0, ulong p1);

	[DllImport("MSVCR140.dll", EntryPoint = "_recalloc", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe void* _recalloc(void* p0, ulong p1, ulong p2);

	[DllImport("KERNEL32.dll", EntryPoint = "GetLastError", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern uint GetLastError();

	[DllImport("KERNEL32.dll", EntryPoint = "WideCharToMultiByte", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe int WideCharToMultiByte(uint p0, uint p1, char* p2, int p3, sbyte* p4, int p5, sbyte* p6, int* p7);

	[DllImport("MSVCR140.dll", EntryPoint = "free", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe void free(void* p0);

	[DllImport("atl140.dll", EntryPoint = "?GetString@CStringT@ATL@@QEBAPEBDXZ", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe ATL.o* ConstructFromAnsi(ATL.o* p0, sbyte* p1);

	[DllImport("MSVCP140.dll", EntryPoint = "?_Allocate@_Container_base0@std@@QEAAXPEA_K@Z", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe void* AllocateBytes(ulong p0);

	[DllImport("MSVCP140.dll", EntryPoint = "?_Assign_range@_Container_base0@std@@QEAAXPEA_K0@Z", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe ATL.o* AssignString(ATL.o* p0, ATL.o* p1);

	[DllImport("ADALSQLNE.DLL", EntryPoint = "??4?$allocator@C@std@@QEAAAEAV01@AEBV01@@Z", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe ATL.o* ConstructDefault(ATL.o* p0);

	[DllImport("OLEAUT32.dll", EntryPoint = "SysFreeString", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe void SysFreeString(char* p0);

	[DllImport("OLEAUT32.dll", EntryPoint = "SysAllocString", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe char* SysAllocString(char* p0);

	[DllImport("atl140.dll", EntryPoint = "??4CComBSTR@ATL@@QEAAAEAV01@AEBV01@@Z", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe ATL.o* CopyString(ATL.o* p0, ATL.o* p1);

	[DllImport("atl140.dll", EntryPoint = "??1CStringData@ATL@@QEAAXXZ", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe ATL.gh* ConstructStringData(ATL.gh* p0, ATL.IAtlStringMgr* p1);

	[DllImport("atl140.dll", EntryPoint = "?AfxGetStringManager@ATL@@YAPEAVIAtlStringMgr@1@XZ", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe ATL.IAtlStringMgr* AfxGetStringManager();

	[DllImport("mfc140.dll", EntryPoint = "?AfxThrowMemoryException@@YGXXZ", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern void AfxThrowMemoryException();

	[DllImport("mfc140.dll", EntryPoint = "?AfxThrowOleException@@YGXJ@Z", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern void AfxThrowOleException(int p0);

	[DllImport("atl140.dll", EntryPoint = "?Append@CStringT@ATL@@QEAAAEAV12@PEB_W@Z", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe ATL.o* AppendString(ATL.o* p0, char* p1);

	[DllImport("atl140.dll", EntryPoint = "??H?$CStringT@_WV?$StrTraitMFC@_WV?$ChTraitsCRT@_W@ATL@@@ATL@@@ATL@@QEBA?AV01@PEB_W@Z", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe ATL.o* ConstructFromWide(ATL.o* p0, char* p1);

	[DllImport("atl140.dll", EntryPoint = "?AllocSysString@CStringT@ATL@@QEBAPEA_WXZ", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe char* AllocSysString(ATL.gh* p0);

	[DllImport("atl140.dll", EntryPoint = "?Release@CStringData@ATL@@QEAAXXZ", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe void ReleaseStringData(ATL.gh* p0);

	[DllImport("atl140.dll", EntryPoint = "??4CComVariant@ATL@@QEAAAEAV01@AEBV01@@Z", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe void DestroyString(ATL.o* p0);

	[DllImport("MSVCR140.dll", EntryPoint = "??2@YAPEAX_K@Z", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe void* @new(ulong p0);

	[DllImport("vcruntime140.dll", EntryPoint = "_CxxThrowException", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe void _CxxThrowException(void* p0, _s__ThrowInfo* p1);

	[DllImport("vcruntime140.dll", EntryPoint = "__ExceptionPtrCopy", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe void __ExceptionPtrCopy(void* p0, void* p1);

	[DllImport("vcruntime140.dll", EntryPoint = "__ExceptionPtrDestroy", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe void __ExceptionPtrDestroy(void* p0);

	/// <summary>
	/// The size argument given to delete and DeleteArray matches the size the block was allocated
	/// with: 8 for handle holders and 32 for the stream holder.
	/// </summary>
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe void DeleteArray(void* p0, ulong p1);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe void delete(void* p0, ulong p1);

	[DllImport("MSVCR140.dll", EntryPoint = "__std_exception_destroy", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe void __std_exception_destroy(__std_exception_data* p0);

	[DllImport("MSVCR140.dll", EntryPoint = "__std_exception_copy", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe void __std_exception_copy(__std_exception_data* p0, __std_exception_data* p1);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe int InitializeCriticalSectionEx(_RTL_CRITICAL_SECTION* p0, uint p1, uint p2);

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe void DestroyComModule(ATL.CAtlComModule* p0);

	[DllImport("KERNEL32.dll", EntryPoint = "GetProcessHeap", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe void* GetProcessHeap();

	[DllImport("KERNEL32.dll", EntryPoint = "HeapDestroy", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe int HeapDestroy(void* p0);

	[DllImport("KERNEL32.dll", EntryPoint = "HeapAlloc", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe void* HeapAlloc(void* p0, uint p1, ulong p2);

	[DllImport("KERNEL32.dll", EntryPoint = "HeapReAlloc", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe void* HeapReAlloc(void* p0, uint p1, void* p2, ulong p3);

	[DllImport("KERNEL32.dll", EntryPoint = "HeapSize", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe ulong HeapSize(void* p0, uint p1, void* p2);

	[DllImport("KERNEL32.dll", EntryPoint = "HeapFree", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe int HeapFree(void* p0, uint p1, void* p2);

	[DllImport("MSVCR140.dll", EntryPoint = "__FrameUnwindFilter", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe int __FrameUnwindFilter(_EXCEPTION_POINTERS* p0);

	[DllImport("VCRUNTIME140.dll", EntryPoint = "__current_exception_context", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe void** __current_exception_context();

	[DllImport("VCRUNTIME140.dll", EntryPoint = "terminate", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern void terminate();

	[DllImport("VCRUNTIME140.dll", EntryPoint = "__current_exception", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe void** __current_exception();

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe void* _getFiberPtrId();

	[DllImport("MSVCR140.dll", EntryPoint = "_cexit", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern void _cexit();

	[DllImport("KERNEL32.dll", EntryPoint = "Sleep", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern void Sleep(uint p0);

	[DllImport("MSVCR140.dll", EntryPoint = "abort", CallingConvention = CallingConvention.Cdecl, SetLastError = true)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern void abort();

	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern void __security_init_cookie();

	/// <summary>
	/// Empty body, so calling it with any pointer, including null, has no effect.
	/// </summary>
	internal static unsafe void ReleaseRefCountBase(std._Ref_count_base* refCount)
	{
	}

	/// <summary>
	/// Stores a handle to a boxed default SqlInt32, so self's first eight bytes must be writable
	/// and must not already hold a live handle, or that handle is lost without being freed.
	/// </summary>
	internal static unsafe QUAVEVEL_SqlInt* InitSqlIntHandle(QUAVEVEL_SqlInt* self)
	{
		SqlInt32 sqlInt = default(SqlInt32);
		// GCHandle.Alloc boxes the struct. The handle keeps that box alive until FreeSqlIntHandle,
		// and GetSqlIntValue returns the box, not a fresh copy.
		IntPtr handle = (IntPtr)GCHandle.Alloc(sqlInt, GCHandleType.Normal);
		*(long*)self = handle.ToInt64();
		return self;
	}

	/// <summary>
	/// Allocates an 8-byte native holder and fills it with a handle to the runtime Type of self's
	/// boxed value. For a holder just built by InitSqlIntHandle this is typeof(SqlInt32). Returns
	/// null when the allocation returns null.
	/// </summary>
	internal static unsafe QUAVEVEL_Type* AllocTypeHandle(QUAVEVEL_SqlInt* self)
	{
		QUAVEVEL_Type* ptr = (QUAVEVEL_Type*)@new(8uL);
		// Set only after the body finishes. If GetSqlIntValue or GCHandle.Alloc throws first, the
		// finally block still sees false and deletes the holder, so no block is left without an
		// owner.
		bool constructed = false;
		QUAVEVEL_Type* result;
		try
		{
			// A null result from @new skips the handle work; the null is returned, and the finally
			// block has nothing to delete because constructed becomes true.
			if (ptr != null)
			{
				// GetType is called on the handle's Target. If self's slot holds no live handle or
				// a null target, the call throws and the partly built holder is deleted in the
				// finally block.
				IntPtr handle = (IntPtr)GCHandle.Alloc(GetSqlIntValue((ca*)self).GetType(), GCHandleType.Normal);
				*(long*)ptr = handle.ToInt64();
				result = ptr;
			}
			else
			{
				result = null;
			}
			constructed = true;
		}
		finally
		{
			if (!constructed)
			{
				delete(ptr, 8uL);
			}
		}
		return result;
	}

	/// <summary>
	/// Follows InitSqlIntHandle with a default SqlBoolean; the SqlString, SqlGuid, SqlBinary,
	/// SqlDateTime and DataTable initializers below work the same way, each filling self's first
	/// eight bytes with a new handle.
	/// </summary>
	internal static unsafe QUAVEVEL_SqlBoolean* InitSqlBooleanHandle(QUAVEVEL_SqlBoolean* self)
	{
		SqlBoolean sqlBoolean = default(SqlBoolean);
		IntPtr handle = (IntPtr)GCHandle.Alloc(sqlBoolean, GCHandleType.Normal);
		*(long*)self = handle.ToInt64();
		return self;
	}

	internal static unsafe QUAVEVEL_SqlString* InitSqlStringHandle(QUAVEVEL_SqlString* self)
	{
		SqlString sqlString = default(SqlString);
		IntPtr handle = (IntPtr)GCHandle.Alloc(sqlString, GCHandleType.Normal);
		*(long*)self = handle.ToInt64();
		return self;
	}

	internal static unsafe QUAVEVEL_SqlGuid* InitSqlGuidHandle(QUAVEVEL_SqlGuid* self)
	{
		SqlGuid sqlGuid = default(SqlGuid);
		IntPtr handle = (IntPtr)GCHandle.Alloc(sqlGuid, GCHandleType.Normal);
		*(long*)self = handle.ToInt64();
		return self;
	}

	internal static unsafe QUAVEVEL_SqlBinary* InitSqlBinaryHandle(QUAVEVEL_SqlBinary* self)
	{
		SqlBinary sqlBinary = default(SqlBinary);
		IntPtr handle = (IntPtr)GCHandle.Alloc(sqlBinary, GCHandleType.Normal);
		*(long*)self = handle.ToInt64();
		return self;
	}

	internal static unsafe QUAVEVEL_SqlDateTime* InitSqlDateTimeHandle(QUAVEVEL_SqlDateTime* self)
	{
		SqlDateTime sqlDateTime = default(SqlDateTime);
		IntPtr handle = (IntPtr)GCHandle.Alloc(sqlDateTime, GCHandleType.Normal);
		*(long*)self = handle.ToInt64();
		return self;
	}

	/// <summary>
	/// DataRow.ItemArray returns a new array each time it is read, so the value is changed in that
	/// copy and the whole array is assigned back. Assigning writes every column of the row, not
	/// only the one at index. An index outside the array makes Array.SetValue throw
	/// IndexOutOfRangeException before the row is touched.
	/// </summary>
	internal static unsafe void SetRowValue(QUAVEVEL_DataRow* self, int index, [MarshalAs(UnmanagedType.U1)] bool val)
	{
		// The bool is boxed when stored. The int and double overloads below repeat these three
		// steps and box their own type.
		object[] itemArray = GetDataRow((bt*)self).ItemArray;
		itemArray.SetValue(val, index);
		GetDataRow((bt*)self).ItemArray = itemArray;
	}

	internal static unsafe void SetRowValue(QUAVEVEL_DataRow* self, int index, int val)
	{
		object[] itemArray = GetDataRow((bt*)self).ItemArray;
		itemArray.SetValue(val, index);
		GetDataRow((bt*)self).ItemArray = itemArray;
	}

	internal static unsafe void SetRowValue(QUAVEVEL_DataRow* self, int index, double val)
	{
		object[] itemArray = GetDataRow((bt*)self).ItemArray;
		itemArray.SetValue(val, index);
		GetDataRow((bt*)self).ItemArray = itemArray;
	}

	internal static unsafe QUAVEVEL_DataTable* InitDataTableHandle(QUAVEVEL_DataTable* self)
	{
		DataTable dataTable = new DataTable();
		IntPtr handle = (IntPtr)GCHandle.Alloc(dataTable, GCHandleType.Normal);
		*(long*)self = handle.ToInt64();
		return self;
	}

	/// <summary>
	/// Turns the string behind value into a managed string through a temporary BSTR, then stores a
	/// handle to that string in self.
	/// </summary>
	internal static unsafe QUAVEVEL_Object* InitObjectFromString(QUAVEVEL_Object* self, ATL.o* value)
	{
		// AllocSysString returns a BSTR that this method owns and must release with SysFreeString,
		// which the finally block does.
		char* bstr = AllocSysString((ATL.gh*)value);
		string str;
		try
		{
			// new string(char*) copies characters up to the first NUL, so anything after an
			// embedded NUL is not copied.
			str = new string(bstr);
		}
		finally
		{
			// Runs even when the copy throws, so the BSTR is released on every path before the
			// handle is made.
			SysFreeString(bstr);
		}
		IntPtr handle = (IntPtr)GCHandle.Alloc(str, GCHandleType.Normal);
		*(long*)self = handle.ToInt64();
		return self;
	}

	/// <summary>
	/// Boxes L into a new object, so later changes to the caller's int never reach the handle
	/// target. The double and bool versions behave the same way.
	/// </summary>
	internal static unsafe QUAVEVEL_Object* InitObjectFromInt(QUAVEVEL_Object* self, int L)
	{
		IntPtr handle = (IntPtr)GCHandle.Alloc(L, GCHandleType.Normal);
		*(long*)self = handle.ToInt64();
		return self;
	}

	internal static unsafe QUAVEVEL_Object* InitObjectFromDouble(QUAVEVEL_Object* self, double d)
	{
		IntPtr handle = (IntPtr)GCHandle.Alloc(d, GCHandleType.Normal);
		*(long*)self = handle.ToInt64();
		return self;
	}

	internal static unsafe QUAVEVEL_Object* InitObjectFromBool(QUAVEVEL_Object* self, [MarshalAs(UnmanagedType.U1)] bool b)
	{
		IntPtr handle = (IntPtr)GCHandle.Alloc(b, GCHandleType.Normal);
		*(long*)self = handle.ToInt64();
		return self;
	}

	/// <summary>
	/// Measures the byte length of the BinaryFormatter form of self's target by writing it to a
	/// throwaway MemoryStream; the bytes themselves are dropped.
	/// </summary>
	internal static unsafe int GetSerializedSize(QUAVEVEL_Object* self)
	{
		MemoryStream memoryStream = new MemoryStream();
		// Serialize throws SerializationException when the target's type is not marked
		// serializable, so only serializable targets give a size.
		new BinaryFormatter().Serialize(memoryStream, GetHandleTarget((bn*)self));
		// ToArray copies the written bytes just to read their count; the stream's Length would
		// give the same number.
		return memoryStream.ToArray().Length;
	}

	/// <summary>
	/// Commit and Rollback act on the SqlTransaction held by the handle; after either one
	/// completes, ADO.NET refuses a second Commit or Rollback on that transaction.
	/// </summary>
	internal static unsafe void CommitTransaction(QUAVEVEL_SqlTransaction* self)
	{
		GetSqlTransaction((bm*)self).Commit();
	}

	internal static unsafe void RollbackTransaction(QUAVEVEL_SqlTransaction* self)
	{
		GetSqlTransaction((bm*)self).Rollback();
	}

	/// <summary>
	/// Open and Close act on the SqlConnection held by the handle. Commands and readers built on
	/// that connection need it open.
	/// </summary>
	internal static unsafe void OpenConnection(QUAVEVEL_SqlConnection* self)
	{
		GetSqlConnection((bl*)self).Open();
	}

	internal static unsafe void CloseConnection(QUAVEVEL_SqlConnection* self)
	{
		GetSqlConnection((bl*)self).Close();
	}

	/// <summary>
	/// Both lookups read the same slot and give the same SqlConnection; the first result is not
	/// kept.
	/// </summary>
	internal static unsafe void ClearConnectionPool(QUAVEVEL_SqlConnection* self)
	{
		GetSqlConnection((bl*)self);
		SqlConnection sqlConnection = GetSqlConnectionAlias((bl*)self);
		// ClearPool empties the pool that matches this connection's connection string, so pooled
		// connections are discarded rather than reused.
		SqlConnection.ClearPool(sqlConnection);
	}

	/// <summary>
	/// Starts a transaction on self's open connection and returns it behind a new 8-byte handle
	/// holder. The caller owns the holder and releases it with DisposeSqlTransactionPointer.
	/// </summary>
	internal static unsafe QUAVEVEL_SqlTransaction* BeginTransactionHandle(QUAVEVEL_SqlConnection* self)
	{
		QUAVEVEL_SqlTransaction* ptr = (QUAVEVEL_SqlTransaction*)@new(8uL);
		bool constructed = false;
		QUAVEVEL_SqlTransaction* result;
		try
		{
			if (ptr != null)
			{
				SqlConnection sqlConnection = GetSqlConnection((bl*)self);
				string transactionName = "";
				// BeginTransaction runs inside the try, so a server error or a closed connection
				// throws before any handle exists, and the finally block deletes the holder.
				IntPtr handle = (IntPtr)GCHandle.Alloc(sqlConnection.BeginTransaction(transactionName), GCHandleType.Normal);
				*(long*)ptr = handle.ToInt64();
				result = ptr;
			}
			else
			{
				result = null;
			}
			constructed = true;
		}
		finally
		{
			if (!constructed)
			{
				delete(ptr, 8uL);
			}
		}
		return result;
	}

	/// <summary>
	/// IsDBNull reads the reader's current row, so Read must have returned true first; index counts
	/// from 0 in column order.
	/// </summary>
	[return: MarshalAs(UnmanagedType.U1)]
	internal static unsafe bool IsDbNullAt(QUAVEVEL_SqlDataReader* self, int index)
	{
		return GetSqlDataReader((bj*)self).IsDBNull(index);
	}

	/// <summary>
	/// Runs self's command and returns the SqlDataReader behind a new 8-byte holder, or null if the
	/// native allocation returns null. The holder follows the same constructed-flag cleanup as
	/// BeginTransactionHandle.
	/// </summary>
	internal static unsafe QUAVEVEL_SqlDataReader* ExecuteReaderHandle(QUAVEVEL_SqlCommand* self)
	{
		QUAVEVEL_SqlDataReader* ptr = (QUAVEVEL_SqlDataReader*)@new(8uL);
		bool constructed = false;
		QUAVEVEL_SqlDataReader* result;
		try
		{
			if (ptr != null)
			{
				// ExecuteReader throws when the command's connection is not open. The exception
				// leaves the try with constructed still false, so the holder is deleted.
				IntPtr handle = (IntPtr)GCHandle.Alloc(GetSqlCommand((bg*)self).ExecuteReader(), GCHandleType.Normal);
				*(long*)ptr = handle.ToInt64();
				result = ptr;
			}
			else
			{
				result = null;
			}
			constructed = true;
		}
		finally
		{
			if (!constructed)
			{
				delete(ptr, 8uL);
			}
		}
		return result;
	}

	/// <summary>
	/// Returns the row count reported by ExecuteNonQuery, which is -1 for statements that affect no
	/// rows, such as DDL.
	/// </summary>
	internal static unsafe int ExecuteNonQueryHandle(QUAVEVEL_SqlCommand* self)
	{
		return GetSqlCommand((bg*)self).ExecuteNonQuery();
	}

	/// <summary>
	/// Every Get* method below follows this pattern: read the 64-bit slot at root, turn it back
	/// into a GCHandle, and cast the Target to the expected type. A wrong type throws
	/// InvalidCastException.
	/// </summary>
	[SecuritySafeCritical]
	internal static unsafe SqlCommand GetSqlCommand(bg* root)
	{
		IntPtr target = new IntPtr(*(long*)root);
		// Turning a zero IntPtr into a GCHandle throws InvalidOperationException, so after the
		// Free method has cleared the slot, a getter fails here and never touches a released
		// handle.
		GCHandle handle = (GCHandle)target;
		return (SqlCommand)handle.Target;
	}

	/// <summary>
	/// Every Free* method below releases the handle and then writes 0 to the slot. A second call on
	/// the same slot throws during the conversion instead of freeing the handle twice.
	/// </summary>
	[SecurityCritical]
	[DebuggerStepThrough]
	internal static unsafe void FreeSqlCommandHandle(bg* root)
	{
		IntPtr target = new IntPtr(*(long*)root);
		GCHandle handle = (GCHandle)target;
		handle.Free();
		*(long*)root = 0L;
	}

	[SecuritySafeCritical]
	internal static unsafe SqlParameterCollection GetSqlParameterCollection(bh* root)
	{
		IntPtr target = new IntPtr(*(long*)root);
		GCHandle handle = (GCHandle)target;
		return (SqlParameterCollection)handle.Target;
	}

	[DebuggerStepThrough]
	[SecurityCritical]
	internal static unsafe void FreeSqlParameterCollectionHandle(bh* root)
	{
		IntPtr target = new IntPtr(*(long*)root);
		GCHandle handle = (GCHandle)target;
		handle.Free();
		*(long*)root = 0L;
	}

	[SecurityCritical]
	[DebuggerStepThrough]
	internal static unsafe void FreeSqlParameterHandle(bi* root)
	{
		IntPtr target = new IntPtr(*(long*)root);
		GCHandle handle = (GCHandle)target;
		handle.Free();
		*(long*)root = 0L;
	}

	[SecuritySafeCritical]
	internal static unsafe SqlDataReader GetSqlDataReader(bj* root)
	{
		IntPtr target = new IntPtr(*(long*)root);
		GCHandle handle = (GCHandle)target;
		return (SqlDataReader)handle.Target;
	}

	[DebuggerStepThrough]
	[SecurityCritical]
	internal static unsafe void FreeSqlDataReaderHandle(bj* root)
	{
		IntPtr target = new IntPtr(*(long*)root);
		GCHandle handle = (GCHandle)target;
		handle.Free();
		*(long*)root = 0L;
	}

	[SecuritySafeCritical]
	internal static unsafe SqlBulkCopy GetSqlBulkCopy(bk* root)
	{
		IntPtr target = new IntPtr(*(long*)root);
		GCHandle handle = (GCHandle)target;
		return (SqlBulkCopy)handle.Target;
	}

	[SecurityCritical]
	[DebuggerStepThrough]
	internal static unsafe void FreeSqlBulkCopyHandle(bk* root)
	{
		IntPtr target = new IntPtr(*(long*)root);
		GCHandle handle = (GCHandle)target;
		handle.Free();
		*(long*)root = 0L;
	}

	[SecuritySafeCritical]
	internal static unsafe SqlConnection GetSqlConnection(bl* root)
	{
		IntPtr target = new IntPtr(*(long*)root);
		GCHandle handle = (GCHandle)target;
		return (SqlConnection)handle.Target;
	}

	/// <summary>
	/// Reads exactly the same slot as GetSqlConnection and returns the same object. Each Alias
	/// getter below mirrors its plain getter in this way.
	/// </summary>
	[SecuritySafeCritical]
	internal static unsafe SqlConnection GetSqlConnectionAlias(bl* root)
	{
		IntPtr target = new IntPtr(*(long*)root);
		GCHandle handle = (GCHandle)target;
		return (SqlConnection)handle.Target;
	}

	[DebuggerStepThrough]
	[SecurityCritical]
	internal static unsafe void FreeSqlConnectionHandle(bl* root)
	{
		IntPtr target = new IntPtr(*(long*)root);
		GCHandle handle = (GCHandle)target;
		handle.Free();
		*(long*)root = 0L;
	}

	[SecuritySafeCritical]
	internal static unsafe SqlTransaction GetSqlTransaction(bm* root)
	{
		IntPtr target = new IntPtr(*(long*)root);
		GCHandle handle = (GCHandle)target;
		return (SqlTransaction)handle.Target;
	}

	[SecuritySafeCritical]
	internal static unsafe SqlTransaction GetSqlTransactionAlias(bm* root)
	{
		IntPtr target = new IntPtr(*(long*)root);
		GCHandle handle = (GCHandle)target;
		return (SqlTransaction)handle.Target;
	}

	[DebuggerStepThrough]
	[SecurityCritical]
	internal static unsafe void FreeSqlTransactionHandle(bm* root)
	{
		IntPtr target = new IntPtr(*(long*)root);
		GCHandle handle = (GCHandle)target;
		handle.Free();
		*(long*)root = 0L;
	}

	/// <summary>
	/// Returns the target uncast, so callers such as GetSerializedSize get whichever boxed value or
	/// string the Init*Object* method stored.
	/// </summary>
	[SecuritySafeCritical]
	internal static unsafe object GetHandleTarget(bn* root)
	{
		IntPtr target = new IntPtr(*(long*)root);
		GCHandle handle = (GCHandle)target;
		return handle.Target;
	}

	[DebuggerStepThrough]
	[SecurityCritical]
	internal static unsafe void FreeObjectHandle(bn* root)
	{
		IntPtr target = new IntPtr(*(long*)root);
		GCHandle handle = (GCHandle)target;
		handle.Free();
		*(long*)root = 0L;
	}

	/// <summary>
	/// The ValueType getters return the boxed struct held by the handle; unboxing it on the
	/// caller's side yields a copy.
	/// </summary>
	[SecuritySafeCritical]
	internal static unsafe ValueType GetSqlDoubleValue(bo* root)
	{
		IntPtr target = new IntPtr(*(long*)root);
		GCHandle handle = (GCHandle)target;
		return (ValueType)handle.Target;
	}

	[DebuggerStepThrough]
	[SecurityCritical]
	internal static unsafe void FreeSqlDoubleHandle(bo* root)
	{
		IntPtr target = new IntPtr(*(long*)root);
		GCHandle handle = (GCHandle)target;
		handle.Free();
		*(long*)root = 0L;
	}

	[SecuritySafeCritical]
	internal static unsafe DataTable GetDataTable(bp* root)
	{
		IntPtr target = new IntPtr(*(long*)root);
		GCHandle handle = (GCHandle)target;
		return (DataTable)handle.Target;
	}

	[SecuritySafeCritical]
	internal static unsafe DataTable GetDataTableAlias(bp* root)
	{
		IntPtr target = new IntPtr(*(long*)root);
		GCHandle handle = (GCHandle)target;
		return (DataTable)handle.Target;
	}

	[DebuggerStepThrough]
	[SecurityCritical]
	internal static unsafe void FreeDataTableHandle(bp* root)
	{
		IntPtr target = new IntPtr(*(long*)root);
		GCHandle handle = (GCHandle)target;
		handle.Free();
		*(long*)root = 0L;
	}

	[SecuritySafeCritical]
	internal static unsafe DataColumnCollection GetDataColumnCollection(bq* root)
	{
		IntPtr target = new IntPtr(*(long*)root);
		GCHandle handle = (GCHandle)target;
		return (DataColumnCollection)handle.Target;
	}

	[DebuggerStepThrough]
	[SecurityCritical]
	internal static unsafe void FreeDataColumnCollectionHandle(bq* root)
	{
		IntPtr target = new IntPtr(*(long*)root);
		GCHandle handle = (GCHandle)target;
		handle.Free();
		*(long*)root = 0L;
	}

	[SecuritySafeCritical]
	internal static unsafe DataColumn GetDataColumn(br* root)
	{
		IntPtr target = new IntPtr(*(long*)root);
		GCHandle handle = (GCHandle)target;
		return (DataColumn)handle.Target;
	}

	[DebuggerStepThrough]
	[SecurityCritical]
	internal static unsafe void FreeDataColumnHandle(br* root)
	{
		IntPtr target = new IntPtr(*(long*)root);
		GCHandle handle = (GCHandle)target;
		handle.Free();
		*(long*)root = 0L;
	}

	[SecuritySafeCritical]
	internal static unsafe DataRowCollection GetDataRowCollection(bs* root)
	{
		IntPtr target = new IntPtr(*(long*)root);
		GCHandle handle = (GCHandle)target;
		return (DataRowCollection)handle.Target;
	}

	[DebuggerStepThrough]
	[SecurityCritical]
	internal static unsafe void FreeDataRowCollectionHandle(bs* root)
	{
		IntPtr target = new IntPtr(*(long*)root);
		GCHandle handle = (GCHandle)target;
		handle.Free();
		*(long*)root = 0L;
	}

	[SecuritySafeCritical]
	internal static unsafe DataRow GetDataRow(bt* root)
	{
		IntPtr target = new IntPtr(*(long*)root);
		GCHandle handle = (GCHandle)target;
		return (DataRow)handle.Target;
	}

	[SecuritySafeCritical]
	internal static unsafe DataRow GetDataRowAlias(bt* root)
	{
		IntPtr target = new IntPtr(*(long*)root);
		GCHandle handle = (GCHandle)target;
		return (DataRow)handle.Target;
	}

	[DebuggerStepThrough]
	[SecurityCritical]
	internal static unsafe void FreeDataRowHandle(bt* root)
	{
		IntPtr target = new IntPtr(*(long*)root);
		GCHandle handle = (GCHandle)target;
		handle.Free();
		*(long*)root = 0L;
	}

	[SecuritySafeCritical]
	internal static unsafe ValueType GetSqlDateTimeValue(bu* root)
	{
		IntPtr target = new IntPtr(*(long*)root);
		GCHandle handle = (GCHandle)target;
		return (ValueType)handle.Target;
	}

	[SecuritySafeCritical]
	internal static unsafe ValueType GetSqlDateTimeAlias(bu* root)
	{
		IntPtr target = new IntPtr(*(long*)root);
		GCHandle handle = (GCHandle)target;
		return (ValueType)handle.Target;
	}

	[DebuggerStepThrough]
	[SecurityCritical]
	internal static unsafe void FreeSqlDateTimeHandle(bu* root)
	{
		IntPtr target = new IntPtr(*(long*)root);
		GCHandle handle = (GCHandle)target;
		handle.Free();
		*(long*)root = 0L;
	}

	[SecuritySafeCritical]
	internal static unsafe ValueType GetSqlBinaryValue(bv* root)
	{
		IntPtr target = new IntPtr(*(long*)root);
		GCHandle handle = (GCHandle)target;
		return (ValueType)handle.Target;
	}

	[SecuritySafeCritical]
	internal static unsafe ValueType GetSqlBinaryAlias(bv* root)
	{
		IntPtr target = new IntPtr(*(long*)root);
		GCHandle handle = (GCHandle)target;
		return (ValueType)handle.Target;
	}

	[DebuggerStepThrough]
	[SecurityCritical]
	internal static unsafe void FreeSqlBinaryHandle(bv* root)
	{
		IntPtr target = new IntPtr(*(long*)root);
		GCHandle handle = (GCHandle)target;
		handle.Free();
		*(long*)root = 0L;
	}

	[SecuritySafeCritical]
	internal static unsafe ValueType GetSqlGuidValue(bw* root)
	{
		IntPtr target = new IntPtr(*(long*)root);
		GCHandle handle = (GCHandle)target;
		return (ValueType)handle.Target;
	}

	[SecuritySafeCritical]
	internal static unsafe ValueType GetSqlGuidAlias(bw* root)
	{
		IntPtr target = new IntPtr(*(long*)root);
		GCHandle handle = (GCHandle)target;
		return (ValueType)handle.Target;
	}

	[DebuggerStepThrough]
	[SecurityCritical]
	internal static unsafe void FreeSqlGuidHandle(bw* root)
	{
		IntPtr target = new IntPtr(*(long*)root);
		GCHandle handle = (GCHandle)target;
		handle.Free();
		*(long*)root = 0L;
	}

	[SecuritySafeCritical]
	internal static unsafe ValueType GetSqlStringValue(bx* root)
	{
		IntPtr target = new IntPtr(*(long*)root);
		GCHandle handle = (GCHandle)target;
		return (ValueType)handle.Target;
	}

	[SecuritySafeCritical]
	internal static unsafe ValueType GetSqlStringAlias(bx* root)
	{
		IntPtr target = new IntPtr(*(long*)root);
		GCHandle handle = (GCHandle)target;
		return (ValueType)handle.Target;
	}

	/// <summary>
	/// Swaps the handle's target for t and keeps the same handle, so the slot value does not change
	/// and every other reader of this slot sees the new value.
	/// </summary>
	[DebuggerStepThrough]
	[SecurityCritical]
	internal static unsafe bx* SetSqlStringValue(bx* root, ValueType t)
	{
		IntPtr target = new IntPtr(*(long*)root);
		GCHandle handle = (GCHandle)target;
		handle.Target = t;
		return root;
	}

	[DebuggerStepThrough]
	[SecurityCritical]
	internal static unsafe void FreeSqlStringHandle(bx* root)
	{
		IntPtr target = new IntPtr(*(long*)root);
		GCHandle handle = (GCHandle)target;
		handle.Free();
		*(long*)root = 0L;
	}

	[SecuritySafeCritical]
	internal static unsafe ValueType GetSqlBooleanValue(bz* root)
	{
		IntPtr target = new IntPtr(*(long*)root);
		GCHandle handle = (GCHandle)target;
		return (ValueType)handle.Target;
	}

	[DebuggerStepThrough]
	[SecurityCritical]
	internal static unsafe void FreeSqlBooleanHandle(bz* root)
	{
		IntPtr target = new IntPtr(*(long*)root);
		GCHandle handle = (GCHandle)target;
		handle.Free();
		*(long*)root = 0L;
	}

	[SecuritySafeCritical]
	internal static unsafe ValueType GetSqlIntValue(ca* root)
	{
		IntPtr target = new IntPtr(*(long*)root);
		GCHandle handle = (GCHandle)target;
		return (ValueType)handle.Target;
	}

	[DebuggerStepThrough]
	[SecurityCritical]
	internal static unsafe void FreeSqlIntHandle(ca* root)
	{
		IntPtr target = new IntPtr(*(long*)root);
		GCHandle handle = (GCHandle)target;
		handle.Free();
		*(long*)root = 0L;
	}

	[SecuritySafeCritical]
	internal static unsafe Type GetTypeValue(cb* root)
	{
		IntPtr target = new IntPtr(*(long*)root);
		GCHandle handle = (GCHandle)target;
		return (Type)handle.Target;
	}

	[SecurityCritical]
	[DebuggerStepThrough]
	internal static unsafe void FreeTypeHandle(cb* root)
	{
		IntPtr target = new IntPtr(*(long*)root);
		GCHandle handle = (GCHandle)target;
		handle.Free();
		*(long*)root = 0L;
	}

	/// <summary>
	/// Reads the first eight bytes of buffer as a pointer and returns it as the buffer's character
	/// data.
	/// </summary>
	internal static unsafe sbyte* GetFixedBufferPointer(ATL.cc* buffer)
	{
		return (sbyte*)*(long*)buffer;
	}

	/// <summary>
	/// Calls free only when pBuff differs from the fixed buffer. If the data still lives in the
	/// fixed buffer, nothing is released, since that buffer was never obtained from the C heap.
	/// </summary>
	internal static unsafe void FreeIfNotFixedBuffer(sbyte* pBuff, sbyte* pszFixedBuffer, int nFixedBufferLength)
	{
		if (pBuff != pszFixedBuffer)
		{
			free(pBuff);
		}
	}

	/// <summary>
	/// Each Dispose*Pointer below reads a holder pointer from the first eight bytes of holder. A
	/// null pointer means nothing is owned and the call does nothing. Otherwise the handle is freed
	/// before the 8-byte block is deleted, so no handle outlives its slot.
	/// </summary>
	internal static unsafe void DisposeSqlCommandPointer(std.cn* holder)
	{
		QUAVEVEL_SqlCommand* ptr = (QUAVEVEL_SqlCommand*)*(long*)holder;
		if (ptr != null)
		{
			// The handle must be freed before delete, because after delete the slot that holds the
			// handle value no longer exists.
			FreeSqlCommandHandle((bg*)ptr);
			delete(ptr, 8uL);
		}
	}

	internal static unsafe void DisposeSqlParameterCollectionPointer(std.cr* holder)
	{
		QUAVEVEL_SqlParameterCollection* ptr = (QUAVEVEL_SqlParameterCollection*)*(long*)holder;
		if (ptr != null)
		{
			FreeSqlParameterCollectionHandle((bh*)ptr);
			delete(ptr, 8uL);
		}
	}

	internal static unsafe void DisposeSqlParameterPointer(std.cv* holder)
	{
		QUAVEVEL_SqlParameter* ptr = (QUAVEVEL_SqlParameter*)*(long*)holder;
		if (ptr != null)
		{
			FreeSqlParameterHandle((bi*)ptr);
			delete(ptr, 8uL);
		}
	}

	internal static unsafe void DisposeSqlDataReaderPointer(std.cx* holder)
	{
		QUAVEVEL_SqlDataReader* ptr = (QUAVEVEL_SqlDataReader*)*(long*)holder;
		if (ptr != null)
		{
			FreeSqlDataReaderHandle((bj*)ptr);
			delete(ptr, 8uL);
		}
	}

	internal static unsafe void DisposeSqlBulkCopyPointer(std.dh* holder)
	{
		QUAVEVEL_SqlBulkCopy* ptr = (QUAVEVEL_SqlBulkCopy*)*(long*)holder;
		if (ptr != null)
		{
			FreeSqlBulkCopyHandle((bk*)ptr);
			delete(ptr, 8uL);
		}
	}

	internal static unsafe void DisposeSqlConnectionPointer(std.dl* holder)
	{
		QUAVEVEL_SqlConnection* ptr = (QUAVEVEL_SqlConnection*)*(long*)holder;
		if (ptr != null)
		{
			FreeSqlConnectionHandle((bl*)ptr);
			delete(ptr, 8uL);
		}
	}

	internal static unsafe void DisposeSqlTransactionPointer(std.dn* holder)
	{
		QUAVEVEL_SqlTransaction* ptr = (QUAVEVEL_SqlTransaction*)*(long*)holder;
		if (ptr != null)
		{
			FreeSqlTransactionHandle((bm*)ptr);
			delete(ptr, 8uL);
		}
	}

	internal static unsafe void DisposeObjectPointer(std.dq* holder)
	{
		QUAVEVEL_Object* ptr = (QUAVEVEL_Object*)*(long*)holder;
		if (ptr != null)
		{
			FreeObjectHandle((bn*)ptr);
			delete(ptr, 8uL);
		}
	}

	/// <summary>
	/// Unlike the others, this holder is 32 bytes and is torn down through axx rather than a single
	/// handle free.
	/// </summary>
	internal static unsafe void DisposeSqlStreamPointer(std.ds* holder)
	{
		QUAVEVEL_SqlStream* ptr = (QUAVEVEL_SqlStream*)*(long*)holder;
		if (ptr != null)
		{
			axx(ptr);
			delete(ptr, 32uL);
		}
	}

	internal static unsafe void DisposeSqlDoublePointer(std.du* holder)
	{
		QUAVEVEL_SqlDouble* ptr = (QUAVEVEL_SqlDouble*)*(long*)holder;
		if (ptr != null)
		{
			FreeSqlDoubleHandle((bo*)ptr);
			delete(ptr, 8uL);
		}
	}

	internal static unsafe void DisposeDataTablePointer(std.dw* holder)
	{
		QUAVEVEL_DataTable* ptr = (QUAVEVEL_DataTable*)*(long*)holder;
		if (ptr != null)
		{
			FreeDataTableHandle((bp*)ptr);
			delete(ptr, 8uL);
		}
	}

	internal static unsafe void DisposeDataColumnCollectionPointer(std.ea* holder)
	{
		QUAVEVEL_DataColumnCollection* ptr = (QUAVEVEL_DataColumnCollection*)*(long*)holder;
		if (ptr != null)
		{
			FreeDataColumnCollectionHandle((bq*)ptr);
			delete(ptr, 8uL);
		}
	}

	internal static unsafe void DisposeDataColumnPointer(std.ec* holder)
	{
		QUAVEVEL_DataColumn* ptr = (QUAVEVEL_DataColumn*)*(long*)holder;
		if (ptr != null)
		{
			FreeDataColumnHandle((br*)ptr);
			delete(ptr, 8uL);
		}
	}

	internal static unsafe void DisposeDataRowCollectionPointer(std.ee* holder)
	{
		QUAVEVEL_DataRowCollection* ptr = (QUAVEVEL_DataRowCollection*)*(long*)holder;
		if (ptr != null)
		{
			FreeDataRowCollectionHandle((bs*)ptr);
			delete(ptr, 8uL);
		}
	}

	internal static unsafe void DisposeDataRowPointer(std.eg* holder)
	{
		QUAVEVEL_DataRow* ptr = (QUAVEVEL_DataRow*)*(long*)holder;
		if (ptr != null)
		{
			FreeDataRowHandle((bt*)ptr);
			delete(ptr, 8uL);
		}
	}

	internal static unsafe void DisposeSqlDateTimePointer(std.ei* holder)
	{
		QUAVEVEL_SqlDateTime* ptr = (QUAVEVEL_SqlDateTime*)*(long*)holder;
		if (ptr != null)
		{
			FreeSqlDateTimeHandle((bu*)ptr);
			delete(ptr, 8uL);
		}
	}

	internal static unsafe void DisposeSqlBinaryPointer(std.ek* holder)
	{
		QUAVEVEL_SqlBinary* ptr = (QUAVEVEL_SqlBinary*)*(long*)holder;
		if (ptr != null)
		{
			FreeSqlBinaryHandle((bv*)ptr);
			delete(ptr, 8uL);
		}
	}

	internal static unsafe void DisposeSqlGuidPointer(std.em* holder)
	{
		QUAVEVEL_SqlGuid* ptr = (QUAVEVEL_SqlGuid*)*(long*)holder;
		if (ptr != null)
		{
			FreeSqlGuidHandle((bw*)ptr);
			delete(ptr, 8uL);
		}
	}

	internal static unsafe void DisposeSqlStringPointer(std.eo* holder)
	{
		QUAVEVEL_SqlString* ptr = (QUAVEVEL_SqlString*)*(long*)holder;
		if (ptr != null)
		{
			FreeSqlStringHandle((bx*)ptr);
			delete(ptr, 8uL);
		}
	}

	internal static unsafe void DisposeSqlBooleanPointer(std.eq* holder)
	{
		QUAVEVEL_SqlBoolean* ptr = (QUAVEVEL_SqlBoolean*)*(long*)holder;
		if (ptr != null)
		{
			FreeSqlBooleanHandle((bz*)ptr);
			delete(ptr, 8uL);
		}
	}

	internal static unsafe void DisposeSqlIntPointer(std.es* holder)
	{
		QUAVEVEL_SqlInt* ptr = (QUAVEVEL_SqlInt*)*(long*)holder;
		if (ptr != null)
		{
			FreeSqlIntHandle((ca*)ptr);
			delete(ptr, 8uL);
		}
	}

	internal static unsafe void DisposeTypePointer(std.ew* holder)
	{
		QUAVEVEL_Type* ptr = (QUAVEVEL_Type*)*(long*)holder;
		if (ptr != null)
		{
			FreeTypeHandle((cb*)ptr);
			delete(ptr, 8uL);
		}
	}

	/// <summary>
	/// All DestroyHolder overloads have empty bodies, so calling any of them changes no state.
	/// </summary>
	internal static unsafe void DestroyHolder(std.cd* holder)
	{
	}

	internal static unsafe void DestroyHolder(std.cf* holder)
	{
	}

	internal static unsafe void DestroyHolder(std.ch* holder)
	{
	}

	internal static unsafe void DestroyHolder(std.cj* holder)
	{
	}

	internal static unsafe void DestroyHolder(std.ck* holder)
	{
	}

	internal static unsafe void DestroyHolder(std.cm* holder)
	{
	}

	internal static unsafe void DestroyHolder(std.co* holder)
	{
	}

	internal static unsafe void DestroyHolder(std.cq* holder)
	{
	}

	internal static unsafe void DestroyHolder(std.cs* holder)
	{
	}

	internal static unsafe void DestroyHolder(std.cu* holder)
	{
	}

	internal static unsafe void DestroyHolder(std.cw* holder)
	{
	}

	internal static unsafe void DestroyHolder(std.cy* holder)
	{
	}

	internal static unsafe void DestroyHolder(std.da* holder)
	{
	}

	internal static unsafe void DestroyHolder(std.dc* holder)
	{
	}

	internal static unsafe void DestroyHolder(std.de* holder)
	{
	}

	internal static unsafe void DestroyHolder(std.dg* holder)
	{
	}

	internal static unsafe void DestroyHolder(std.di* holder)
	{
	}

	internal static unsafe void DestroyHolder(std.dk* holder)
	{
	}

	internal static unsafe void DestroyHolder(std.dm* holder)
	{
	}

	internal static unsafe void DestroyHolder(std.dp* holder)
	{
	}

	internal static unsafe void DestroyHolder(std.dr* holder)
	{
	}

	internal static unsafe void DestroyHolder(std.dt* holder)
	{
	}

	internal static unsafe void DestroyHolder(std.dv* holder)
	{
	}

	internal static unsafe void DestroyHolder(std.dx* holder)
	{
	}

	internal static unsafe void DestroyHolder(std.dz* holder)
	{
	}

	internal static unsafe void DestroyHolder(std.eb* holder)
	{
	}

	internal static unsafe void DestroyHolder(std.ed* holder)
	{
	}

	internal static unsafe void DestroyHolder(std.ef* holder)
	{
	}

	internal static unsafe void DestroyHolder(std.eh* holder)
	{
	}

	internal static unsafe void DestroyHolder(std.ej* holder)
	{
	}

	internal static unsafe void DestroyHolder(std.el* holder)
	{
	}

	internal static unsafe void DestroyHolder(std.en* holder)
	{
	}

	internal static unsafe void DestroyHolder(std.ep* holder)
	{
	}

	internal static unsafe void DestroyHolder(std.er* holder)
	{
	}

	internal static unsafe void DestroyHolder(std.et* holder)
	{
	}

	internal static unsafe void DestroyHolder(std.ev* holder)
	{
	}

	/// <summary>
	/// Builds an HRESULT from GetLastError and passes it to ThrowIfFailedHResult.
	/// </summary>
	internal static void ThrowLastWin32Error()
	{
		uint lastError = GetLastError();
		// A positive Win32 code keeps its low 16 bits and gets 0x80070000 added. For example, 5
		// becomes 0x80070005. A value of 0, or one whose top bit is already set, is passed through
		// unchanged.
		uint hr = (((int)lastError <= 0) ? lastError : ((lastError & 0xFFFF) | 0x80070000u));
		ThrowIfFailedHResult((int)hr);
	}

	/// <summary>
	/// Frees the BSTR whose pointer sits in the first eight bytes of bstr; the slot itself is not
	/// cleared.
	/// </summary>
	internal static unsafe void FreeComBstr(ATL.CComBSTR* bstr)
	{
		SysFreeString((char*)*(long*)bstr);
	}

	/// <summary>
	/// Empty body: this placement form of delete frees nothing.
	/// </summary>
	internal static unsafe void delete(void* A_0, void* A_1, e.__clr_placement_new_t A_2)
	{
	}

	/// <summary>
	/// For 0x8007000E it calls AfxThrowMemoryException; every other code, including 0, goes to
	/// AfxThrowOleException.
	/// </summary>
	internal static void ThrowIfFailedHResult(int hr)
	{
		if (hr == unchecked((int)0x8007000Eu))
		{
			AfxThrowMemoryException();
		}
		AfxThrowOleException(hr);
	}

	/// <summary>
	/// Hands the address of ayg to _atexit_m, which receives it as an exit callback.
	/// </summary>
	internal static unsafe void RegisterAtExitCallback()
	{
		_atexit_m(&ayg);
	}

	/// <summary>
	/// Wraps both the failure that stopped the load and the one raised while cleaning up, so
	/// neither is lost. nestedException is null when the cleanup threw something not derived from
	/// Exception.
	/// </summary>
	internal static void ThrowNestedLoadException(Exception innerException, Exception nestedException)
	{
		throw new c.ModuleLoadExceptionHandlerException("A nested exception occurred after the primary exception that caused the C++ module to fail to load.\n", innerException, nestedException);
	}

	internal static void ThrowModuleLoadException(string errorMessage)
	{
		throw new c.ModuleLoadException(errorMessage);
	}

	internal static void ThrowModuleLoadExceptionWithInner(string errorMessage, Exception innerException)
	{
		throw new c.ModuleLoadException(errorMessage, innerException);
	}

	/// <summary>
	/// Adds handler to the module uninitializer's handler list. RegisterUnloadEvents passes
	/// OnProcessUnload through here.
	/// </summary>
	internal static void AddUnloadHandler(EventHandler handler)
	{
		c.ModuleUninitializer._ModuleUninitializer.AddHandler(handler);
	}

	/// <summary>
	/// Returns false while __scrt_native_dllmain_reason is 0 or 1, and true for any other value.
	/// For example, 2 gives true.
	/// </summary>
	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool __scrt_is_safe_for_managed_code()
	{
		uint num = __scrt_native_dllmain_reason;
		if (num == 0 || num == 1)
		{
			return false;
		}
		return true;
	}

	/// <summary>
	/// Keeps a boxed int.MaxValue alive until the call and returns 0; whatever cookie holds is not
	/// read.
	/// </summary>
	[SecuritySafeCritical]
	internal static unsafe int KeepAliveCookie(void* cookie)
	{
		GC.KeepAlive(int.MaxValue);
		return 0;
	}

	/// <summary>
	/// True when ayp() holds and afb is false, or when ayq() holds, afh is false and the native
	/// startup state is uninitialized. RunExitCleanup clears afb and afh, so it changes this
	/// result.
	/// </summary>
	[SecuritySafeCritical]
	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool ShouldRunShutdown()
	{
		return (ayp() && !afb) || (ayq() && !afh && __scrt_current_native_startup_state == __scrt_native_startup_state.uninitialized);
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool IsStartupComplete()
	{
		return aez;
	}

	/// <summary>
	/// Despite its name, this clears UnloadRequested, so OnProcessUnload skips its work until that
	/// field is nonzero again.
	/// </summary>
	internal static void ResetRefCount()
	{
		UnloadRequested = 0;
	}

	/// <summary>
	/// Clearing the guard lets the next OnProcessUnload call with UnloadRequested set run its
	/// decrement and exit callback again.
	/// </summary>
	internal static void ResetUnloadGuard()
	{
		UnloadGuard = 0;
	}

	internal static void ResetInitializedFlag()
	{
		InitializedFlag = false;
	}

	/// <summary>
	/// These reset methods only write NotStarted into the Progress fields and call nothing else.
	/// </summary>
	internal static void ResetStartupProgress()
	{
		StartupProgress = c.Progress.NotStarted;
	}

	internal static void ResetLoadProgress()
	{
		LoadProgress = c.Progress.NotStarted;
	}

	internal static void ResetShutdownProgress()
	{
		ShutdownProgress = c.Progress.NotStarted;
	}

	internal static void ResetExitProgress()
	{
		ExitProgress = c.Progress.NotStarted;
	}

	/// <summary>
	/// Stores this message in support's holder before calling ayt, so a load failure reported
	/// afterwards through GetMessageText names the default-appdomain stage.
	/// </summary>
	[SecuritySafeCritical]
	internal static unsafe void FailDefaultAppDomainInit(c.LanguageSupport* support)
	{
		SetMessageText((gl*)support, "The C++ module failed to load while attempting to initialize the default appdomain.\n");
		ayt();
	}

	/// <summary>
	/// Sets its stage message before registering, so a throw from AddUnloadHandler surfaces with
	/// this text in LoadModuleSafely's exception.
	/// </summary>
	[DebuggerStepThrough]
	[SecurityCritical]
	internal static unsafe void RegisterUnloadEvents(c.LanguageSupport* support)
	{
		SetMessageText((gl*)support, "The C++ module failed to load during registration for the unload events.\n");
		AddUnloadHandler(OnProcessUnload);
	}

	[SecurityCritical]
	internal static void RunAppExitCallback()
	{
		_app_exit_callback();
	}

	/// <summary>
	/// Runs _exit_callback, then clears afb and afh. If afe is set, it also runs _cexit and marks
	/// the native startup state as uninitialized. Always returns 0.
	/// </summary>
	[SecurityCritical]
	internal static unsafe int RunExitCleanup(void* cookie)
	{
		_exit_callback();
		afb = false;
		if (afe)
		{
			_cexit();
			// The state is reset only after _cexit has run, so ShouldRunShutdown cannot see an
			// uninitialized state while C runtime teardown is still going on.
			__scrt_current_native_startup_state = __scrt_native_startup_state.uninitialized;
			afe = false;
		}
		afh = false;
		return 0;
	}

	/// <summary>
	/// Registered by RegisterUnloadEvents. It does its work at most once between resets of
	/// UnloadGuard, and only while UnloadRequested is nonzero.
	/// </summary>
	[SecurityCritical]
	[System.Runtime.ConstrainedExecution.ReliabilityContract(System.Runtime.ConstrainedExecution.Consistency.WillNotCorruptState, System.Runtime.ConstrainedExecution.Cer.Success)]
	[PrePrepareMethod]
	internal static void OnProcessUnload(object A_0, EventArgs A_1)
	{
		// Exchange returns the previous value, so only the caller that changes 0 to 1 gets in; a
		// concurrent or repeated call sees 1 and skips.
		if (UnloadRequested != 0 && Interlocked.Exchange(ref UnloadGuard, 1) == 0)
		{
			// The decrement result is taken before the exit callback runs. With afc at 1 it
			// reaches 0 and azk runs afterwards; with afc at 2 it reaches 1 and azk is skipped.
			bool flag = Interlocked.Decrement(ref afc) == 0;
			RunAppExitCallback();
			if (flag)
			{
				azk();
			}
		}
	}

	/// <summary>
	/// Undoes the afc increment made by LoadModuleSafely after a failed load, running the same
	/// decrement, exit callback and azk steps as OnProcessUnload. Any exception raised during that
	/// cleanup is rethrown as a nested load exception.
	/// </summary>
	[SecurityCritical]
	[DebuggerStepThrough]
	[System.Runtime.ConstrainedExecution.ReliabilityContract(System.Runtime.ConstrainedExecution.Consistency.WillNotCorruptState, System.Runtime.ConstrainedExecution.Cer.Success)]
	internal static unsafe void ReleaseOnFailure(c.LanguageSupport* support, Exception innerException)
	{
		try
		{
			bool flag = Interlocked.Decrement(ref afc) == 0;
			RunAppExitCallback();
			if (flag)
			{
				azk();
			}
		}
		catch (Exception nestedException)
		{
			ThrowNestedLoadException(innerException, nestedException);
		}
		catch
		{
			ThrowNestedLoadException(innerException, null);
		}
	}

	/// <summary>
	/// Must run before any SetMessageText or GetMessageText on support, since those read the handle
	/// that AllocMessageHolder writes into the first eight bytes.
	/// </summary>
	[SecurityCritical]
	internal static unsafe c.LanguageSupport* InitMessageHolder(c.LanguageSupport* support)
	{
		AllocMessageHolder((gl*)support);
		return support;
	}

	[SecurityCritical]
	internal static unsafe void DisposeMessageHolder(c.LanguageSupport* support)
	{
		FreeMessageHolder((gl*)support);
	}

	/// <summary>
	/// Loads the module with afc counting it, and turns any failure into a ModuleLoadException that
	/// carries the last stage message and the original exception.
	/// </summary>
	[SecurityCritical]
	[DebuggerStepThrough]
	[System.Runtime.ConstrainedExecution.ReliabilityContract(System.Runtime.ConstrainedExecution.Consistency.WillNotCorruptState, System.Runtime.ConstrainedExecution.Cer.Success)]
	internal static unsafe void LoadModuleSafely(c.LanguageSupport* support)
	{
		bool flag = false;
		RuntimeHelpers.PrepareConstrainedRegions();
		try
		{
			SetMessageText((gl*)support, "The C++ module failed to load.\n");
			// The increment sits in a finally block inside a constrained region, so it and the
			// flag assignment run together and cannot be cut apart by an asynchronous abort
			// between them.
			RuntimeHelpers.PrepareConstrainedRegions();
			try
			{
			}
			finally
			{
				// flag records that afc was raised, so the catch blocks decrement it only when
				// this line has actually run.
				Interlocked.Increment(ref afc);
				flag = true;
			}
			azh(support);
		}
		catch (Exception innerException)
		{
			// If the failure came before the increment, afc is left alone and only the exception
			// is raised.
			if (flag)
			{
				ReleaseOnFailure(support, innerException);
			}
			// GetMessageText returns whichever stage message was stored last, so a stage that set
			// its own text, such as RegisterUnloadEvents, is the one named in the exception.
			ThrowModuleLoadExceptionWithInner(GetMessageText((gl*)support), innerException);
		}
		catch
		{
			if (flag)
			{
				ReleaseOnFailure(support, null);
			}
			ThrowModuleLoadExceptionWithInner(GetMessageText((gl*)support), null);
		}
	}

	/// <summary>
	/// Returns null until SetMessageText has been called, because AllocMessageHolder creates the
	/// handle with a null target.
	/// </summary>
	[SecuritySafeCritical]
	internal static unsafe string GetMessageText(gl* holder)
	{
		IntPtr target = new IntPtr(*(long*)holder);
		GCHandle handle = (GCHandle)target;
		return (string)handle.Target;
	}

	[DebuggerStepThrough]
	[SecurityCritical]
	internal static unsafe gl* SetMessageText(gl* holder, string t)
	{
		IntPtr target = new IntPtr(*(long*)holder);
		GCHandle handle = (GCHandle)target;
		handle.Target = t;
		return holder;
	}

	[SecurityCritical]
	[DebuggerStepThrough]
	internal static unsafe void FreeMessageHolder(gl* holder)
	{
		IntPtr target = new IntPtr(*(long*)holder);
		GCHandle handle = (GCHandle)target;
		handle.Free();
		*(long*)holder = 0L;
	}

	/// <summary>
	/// Allocates a handle with a null target and writes its value into holder's first eight bytes;
	/// FreeMessageHolder later releases it and zeroes the slot.
	/// </summary>
	[SecuritySafeCritical]
	[DebuggerStepThrough]
	internal static unsafe gl* AllocMessageHolder(gl* holder)
	{
		IntPtr handle = (IntPtr)GCHandle.Alloc(null, GCHandleType.Normal);
		*(long*)holder = handle.ToInt64();
		return holder;
	}

	[SecurityCritical]
	[DebuggerStepThrough]
	internal static unsafe ValueType GetValueTypeHandleTarget()
	{
		if (ValueHandlePointer != null)
		{
			IntPtr value = new IntPtr(ValueHandlePointer);
			return GCHandle.FromIntPtr(value);
		}
		return null;
	}

	[SecurityCritical]
	[DebuggerStepThrough]
	internal static unsafe void SetValueTypeHandleTarget(object value)
	{
		ValueHandlePointer = null;
		azw(value);
	}

	[SecurityCritical]
	[DebuggerStepThrough]
	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool HasScopeObject()
	{
		return azx() != null;
	}

	[SecurityCritical]
	[DebuggerStepThrough]
	internal static void IncrementScopeCount()
	{
		if (!HasScopeObject())
		{
			SetValueTypeHandleTarget(new object());
			ScopeRefCount = 0;
		}
		ScopeRefCount++;
	}

	[SecurityCritical]
	[DebuggerStepThrough]
	internal static void DecrementScopeCount()
	{
		ScopeRefCount--;
		if (ScopeRefCount == 0)
		{
			azy();
		}
	}

	[SecurityCritical]
	[DebuggerStepThrough]
	internal static void EnterScopeLock()
	{
		Monitor.Enter(azx());
	}

	[DebuggerStepThrough]
	[SecurityCritical]
	internal static void ExitScopeLock()
	{
		Monitor.Exit(azx());
	}

	[SecurityCritical]
	[DebuggerStepThrough]
	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool TryEnterScopeLock()
	{
		bool flag = false;
		if (HasScopeObject())
		{
			EnterScopeLock();
			flag = true;
		}
		return flag;
	}

	[SecurityCritical]
	[DebuggerStepThrough]
	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool TryExitScopeLock()
	{
		bool flag = false;
		if (HasScopeObject())
		{
			ExitScopeLock();
			flag = true;
		}
		return flag;
	}

	[SecurityCritical]
	[DebuggerStepThrough]
	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool AcquireScope()
	{
		IncrementScopeCount();
		return HasScopeObject();
	}

	[SecurityCritical]
	[DebuggerStepThrough]
	internal static void ReleaseScope()
	{
		DecrementScopeCount();
	}

	[SecurityCritical]
	[DebuggerStepThrough]
	internal static unsafe int _initatexit_m()
	{
		int result = 0;
		if (AcquireScope())
		{
			// AllocHGlobal throws OutOfMemoryException on failure, so no null pointer reaches
			// EncodePointer.
			IntPtr intPtr = Marshal.AllocHGlobal(256);
			// The begin pointer is stored encoded with EncodePointer, and the end pointer is set
			// equal to it, which makes the list start empty.
			aft = (delegate*<void>*)EncodePointer(intPtr.ToPointer());
			afx = aft;
			// 256 bytes hold 32 eight-byte function pointers, so the capacity is counted in
			// entries.
			afu = 32uL;
			result = 1;
		}
		return result;
	}

	[DebuggerStepThrough]
	[SecurityCritical]
	internal static unsafe int _initatexit_app_domain()
	{
		if (AcquireScope())
		{
			IntPtr intPtr = Marshal.AllocHGlobal(256);
			__onexitbegin_app_domain = (delegate*<void>*)EncodePointer(intPtr.ToPointer());
			__onexitend_app_domain = __onexitbegin_app_domain;
			__exit_list_size_app_domain = 32uL;
		}
		return 1;
	}

	[DebuggerStepThrough]
	internal static System.ModuleHandle GetThisModuleHandle()
	{
		return typeof(c.ThisModule).Module.ModuleHandle;
	}

	[SecurityCritical]
	[DebuggerStepThrough]
	internal static unsafe delegate*<void*> ResolveMethodToken(delegate*<void*> methodToken)
	{
		System.ModuleHandle moduleHandle = GetThisModuleHandle();
		// Only the low 32 bits of the pointer value survive the int cast. A token not defined in
		// this module makes ResolveMethodHandle throw.
		RuntimeMethodHandle methodHandle = moduleHandle.ResolveMethodHandle((int)(nint)methodToken);
		IntPtr functionPointer = methodHandle.GetFunctionPointer();
		return (delegate*<void*>)functionPointer.ToPointer();
	}
}
