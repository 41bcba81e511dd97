/*
 * Pointer-level helpers for lists, vectors and trees that are laid out in native memory. Each
 * iterator is a single 8-byte node pointer, so the construct, compare and value helpers only read
 * or write that first long, and element values are read at fixed byte offsets inside nodes. The
 * allocation helpers check the element count against the largest ulong divided by the element
 * size. They then send byte counts of 4096 or more to AllocateLarge, smaller nonzero counts to
 * @new, and zero to null. Frees go through the sized delete. Other helpers keep a managed
 * InflateDelegate reachable from unmanaged memory through a GCHandle, and forward timestamp
 * requests to _time64.
 */
using System;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Security;

internal partial class Module1
{
	/// <summary>
	/// Sized free. The size arguments in this file are 24 (kind nodes and iterator pairs), 136
	/// (risk parameter nodes), 64 (tree nodes), 8 (the handle block of an invoker) and 56 (an
	/// inflate function).
	/// </summary>
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe void delete(void* _Ptr, ulong _Size);

	/// <summary>
	/// C runtime _time64 with the cdecl convention. It returns the current time as seconds since
	/// the epoch and also stores it through _Time when that pointer is not null.
	/// </summary>
	[DllImport("msvcrt", CallingConvention = CallingConvention.Cdecl, EntryPoint = "_time64", SetLastError = true)]
	[MethodImpl(MethodImplOptions.Unmanaged)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe long _time64(long* _Time);

	/// <summary>
	/// Three-argument form. The two-argument AddSection overload further down always passes true
	/// for flag.
	/// </summary>
	[MethodImpl(MethodImplOptions.Unmanaged | MethodImplOptions.PreserveSig)]
	[SuppressUnmanagedCodeSecurity]
	internal static extern unsafe void AddSection(TSectionArray* sections, TSection* Section, [MarshalAs(UnmanagedType.U1)] bool flag);

	/// <summary>
	/// Two iterators are unequal only when their stored node pointers differ. The list itself is
	/// not stored, so iterators from different lists that hold the same node compare equal.
	/// </summary>
	[return: MarshalAs(UnmanagedType.U1)]
	internal static unsafe bool RiskParameterIteratorNotEqual(std.aau* iterator, std.aau* _Right)
	{
		return (*(long*)iterator != *(long*)_Right) ? true : false;
	}

	/// <summary>
	/// Only _Pnode is kept and _Plist is ignored, so the iterator takes up exactly the 8 bytes of
	/// one node pointer.
	/// </summary>
	internal static unsafe std.aar* ConstructKindIterator(std.aar* iterator, std.aav* _Pnode, std.aaw* _Plist)
	{
		*(long*)iterator = (long)_Pnode;
		return iterator;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static unsafe bool KindIteratorEquals(std.aar* iterator, std.aar* _Right)
	{
		return (*(long*)iterator == *(long*)_Right);
	}

	internal static unsafe std.aaq* ConstructKindConstIterator(std.aaq* iterator, std.aav* _Pnode, std.aaw* _Plist)
	{
		*(long*)iterator = (long)_Pnode;
		return iterator;
	}

	/// <summary>
	/// The allocator shares the list's address, so casting the list pointer is enough. The same
	/// holds for every allocator getter below that only casts.
	/// </summary>
	internal static unsafe std.aax* GetKindAllocator(std.aas* list)
	{
		return (std.aax*)list;
	}

	/// <summary>
	/// The first long of the list is its head node. lqv receives that head before the head's 24
	/// bytes are freed; reversing the two steps would hand lqv freed memory.
	/// </summary>
	internal static unsafe void DestroyKindList(std.aas* list)
	{
		lqv((std.aax*)list, (std.aav*)(*(long*)list));
		delete((void*)(*(long*)list), 24uL);
	}

	/// <summary>
	/// The end position of the list is its head node, so the end iterator is a copy of the list's
	/// first long.
	/// </summary>
	internal static unsafe std.aaq* KindListEnd(std.aas* list, std.aaq* result)
	{
		*(long*)result = *(long*)list;
		return result;
	}

	internal static unsafe std.aax* CopyKindAllocator(std.aax* allocator, std.aax* _Al)
	{
		return allocator;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static unsafe bool RiskParameterIteratorEquals(std.aau* iterator, std.aau* _Right)
	{
		return (*(long*)iterator == *(long*)_Right) ? true : false;
	}

	/// <summary>
	/// The value sits 16 bytes into the node. For a node at 0x1000, this returns 0x1010.
	/// </summary>
	internal static unsafe TRiskParameter* RiskParameterIteratorValue(std.aau* iterator)
	{
		return (TRiskParameter*)(*(long*)iterator + 16L);
	}

	internal static unsafe std.aax* GetKindAllocatorFromPair(std.aaz* pair)
	{
		return (std.aax*)pair;
	}

	internal static unsafe std.aax* KindAllocatorOfList(std.aas* list)
	{
		return (std.aax*)list;
	}

	internal static unsafe std.aax* KindAllocatorOfPair(std.aaz* pair)
	{
		return (std.aax*)pair;
	}

	internal static unsafe std.aaw* AddressOfKindList(std.aaw* _Val)
	{
		return _Val;
	}

	internal static unsafe TRiskParameter.TKindOf* ForwardKind(TRiskParameter.TKindOf* _Arg)
	{
		return _Arg;
	}

	internal static unsafe void FreeKindNode(std.aax* _Al, std.aav* _Ptr)
	{
		delete((void*)_Ptr, 24uL);
	}

	internal static unsafe void ReleaseContainer(std.abb* container)
	{
		lre((std.abc*)container);
	}

	/// <summary>
	/// This is the same bound that AllocateKindNodes checks, so a size check made here agrees with
	/// the allocation check.
	/// </summary>
	internal static unsafe ulong KindListMaxSize(std.aas* list)
	{
		return 768614336404564650uL;
	}

	internal static unsafe ulong KindAllocatorMaxSize(std.aax* allocator)
	{
		return 768614336404564650uL;
	}

	internal static unsafe TRiskParameter.TKindOf* MoveKind(TRiskParameter.TKindOf* _Arg)
	{
		return _Arg;
	}

	internal static unsafe std.aax* ForwardKindAllocator(std.aax* _Arg)
	{
		return _Arg;
	}

	internal static unsafe void DeallocateKindNode(std.aax* _Al, std.aav* _Ptr)
	{
		delete((void*)_Ptr, 24uL);
	}

	/// <summary>
	/// The pointer owns nothing, so destroying it does nothing.
	/// </summary>
	internal static unsafe void DestroyKindNodePointer(std.aav** _Obj)
	{
	}

	internal static unsafe void ConstructKindNodePointer(std.aav** _Obj, std.aav** source)
	{
		*(long*)_Obj = *(long*)source;
	}

	/// <summary>
	/// The old pointer is read before the new one is written, and then returned. The caller becomes
	/// responsible for the node it gets back.
	/// </summary>
	internal static unsafe std.aav* ExchangeKindNode(std.aav** _Val, std.aav** _New_val)
	{
		long num = *(long*)_Val;
		*(long*)_Val = *(long*)_New_val;
		return (std.aav*)num;
	}

	internal static unsafe void CopyKindNodePointer(std.aav** _Obj, std.aav** source)
	{
		*(long*)_Obj = *(long*)source;
	}

	internal static unsafe TRiskParameter.TKindOf* AddressOfKind(TRiskParameter.TKindOf* _Val)
	{
		return _Val;
	}

	/// <summary>
	/// A kind value is a plain 4-byte integer and needs no destruction.
	/// </summary>
	internal static unsafe void DestroyKind(std.aax* allocator, TRiskParameter.TKindOf* _Ptr)
	{
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static unsafe bool KindConstIteratorNotEqual(std.aaq* iterator, std.aaq* _Right)
	{
		return (*(long*)iterator != *(long*)_Right) ? true : false;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static unsafe bool KindConstIteratorEquals(std.aaq* iterator, std.aaq* _Right)
	{
		return (*(long*)iterator == *(long*)_Right) ? true : false;
	}

	/// <summary>
	/// Same 16-byte value offset as RiskParameterIteratorValue, applied to kind nodes.
	/// </summary>
	internal static unsafe TRiskParameter.TKindOf* KindConstIteratorValue(std.aaq* iterator)
	{
		return (TRiskParameter.TKindOf*)(*(long*)iterator + 16L);
	}

	internal static unsafe std.aav* AllocateKindNodes(std.aax* allocator, ulong _Count)
	{
		// 768614336404564650 is the largest ulong divided by the 24-byte node size
		// (18446744073709551615 / 24). A larger count would overflow _Count * 24, so it is passed
		// to ThrowLengthError before any multiplication.
		if (_Count > 768614336404564650uL)
		{
			ThrowLengthError();
		}
		// Example: _Count 3 gives 72 bytes, which goes to @new; _Count 200 gives 4800 bytes, which
		// goes to AllocateLarge.
		ulong num = _Count * 24uL;
		// Byte counts of 4096 or more go through AllocateLarge and smaller ones through @new. A zero count
		// returns null without allocating, so callers must accept null for an empty request.
		void* result = ((num >= 4096) ? AllocateLarge(num) : ((num == 0uL) ? null : @new(num)));
		return (std.aav*)result;
	}

	/// <summary>
	/// The kind is copied as one 32-bit integer. ConstructKindCopy below does the same copy.
	/// </summary>
	internal static unsafe void ConstructKind(std.aax* allocator, TRiskParameter.TKindOf* _Ptr, TRiskParameter.TKindOf* value)
	{
		*(int*)_Ptr = *(int*)value;
	}

	internal static unsafe void ConstructKindCopy(std.aax* allocator, TRiskParameter.TKindOf* _Ptr, TRiskParameter.TKindOf* value)
	{
		*(int*)_Ptr = *(int*)value;
	}

	internal static unsafe std.aav* ReplaceKindNode(std.aav** _Val, std.aav** _New_val)
	{
		long num = *(long*)_Val;
		*(long*)_Val = *(long*)_New_val;
		return (std.aav*)num;
	}

	internal static unsafe void AssignKindNodePointer(std.aav** _Obj, std.aav** source)
	{
		*(long*)_Obj = *(long*)source;
	}

	internal static unsafe std.aav** AddressOfKindNode(std.aav** _Val)
	{
		return _Val;
	}

	internal static unsafe void* VoidifyKindNode(std.aav** _It)
	{
		return _It;
	}

	internal static unsafe std.aav** ForwardKindNode(std.aav** _Arg)
	{
		return _Arg;
	}

	internal static unsafe std.aav** MoveKindNode(std.aav** _Arg)
	{
		return _Arg;
	}

	/// <summary>
	/// Same as ExchangeKindNode, but the replacement is read through a void**, so a null slot can
	/// be swapped in. The old node is returned to the caller.
	/// </summary>
	internal static unsafe std.aav* ExchangeKindNodeWithNull(std.aav** _Val, void** _New_val)
	{
		long num = *(long*)_Val;
		*(long*)_Val = *(long*)_New_val;
		return (std.aav*)num;
	}

	internal static unsafe void* VoidifyKind(TRiskParameter.TKindOf* _It)
	{
		return _It;
	}

	internal static unsafe TRiskParameter.TKindOf* ForwardKindValue(TRiskParameter.TKindOf* _Arg)
	{
		return _Arg;
	}

	internal static unsafe std.aav** AsKindNodeReference(std.aav** _Arg)
	{
		return _Arg;
	}

	/// <summary>
	/// Placement delete does nothing, because placement new below allocates nothing.
	/// </summary>
	internal static unsafe void delete(void* pointer, void* place, u.__clr_placement_new_t tag)
	{
	}

	/// <summary>
	/// Returns _Where unchanged and ignores size; the object is built in memory the caller already
	/// owns.
	/// </summary>
	internal static unsafe void* PlacementNew(ulong size, void* _Where, u.__clr_placement_new_t tag)
	{
		return _Where;
	}

	/// <summary>
	/// As with kind lists, the end iterator holds the head node read from the list's first 8 bytes.
	/// </summary>
	internal static unsafe std.aat* RiskParameterListEnd(std.abd* list, std.aat* result)
	{
		*(long*)result = *(long*)list;
		return result;
	}

	internal static unsafe std.abe* ConstructRiskParameterIteratorBase(std.abe* iterator, std.abf* _Pnode, std.abg* _Plist)
	{
		*(long*)iterator = (long)_Pnode;
		return iterator;
	}

	/// <summary>
	/// Like the kind iterators, this stores only the node pointer and drops the list pointer.
	/// </summary>
	internal static unsafe std.aau* ConstructRiskParameterIterator(std.aau* iterator, std.abf* _Pnode, std.abg* _Plist)
	{
		*(long*)iterator = (long)_Pnode;
		return iterator;
	}

	internal static unsafe std.aat* ConstructRiskParameterConstIterator(std.aat* iterator, std.abf* _Pnode, std.abg* _Plist)
	{
		*(long*)iterator = (long)_Pnode;
		return iterator;
	}

	internal static unsafe std.abg* AddressOfRiskParameterList(std.abg* _Val)
	{
		return _Val;
	}

	internal static unsafe void ReleaseRiskParameterList(std.abg* list)
	{
	}

	internal static unsafe TRiskParameter* AddressOfRiskParameter(TRiskParameter* _Val)
	{
		return _Val;
	}

	internal static unsafe void DestroyRiskParameterNodePointer(std.abf** _Obj)
	{
	}

	/// <summary>
	/// Risk parameter nodes are 136 bytes, so the free passes that size.
	/// </summary>
	internal static unsafe void FreeRiskParameterNode(std.abi* _Al, std.abf* _Ptr)
	{
		delete((void*)_Ptr, 136uL);
	}

	internal static unsafe std.abi* GetRiskParameterAllocator(std.abj* pair)
	{
		return (std.abi*)pair;
	}

	internal static unsafe std.abi* GetRiskParameterListAllocator(std.abd* list)
	{
		return (std.abi*)list;
	}

	/// <summary>
	/// GetTime, GetTimeStamp, GetTimeValue and GetTimeNow are identical forwards to _time64.
	/// </summary>
	internal static unsafe long GetTime(long* _Time)
	{
		return _time64(_Time);
	}

	/// <summary>
	/// Reads the pointer stored in the first 8 bytes of owner. No null check is made.
	/// </summary>
	internal static unsafe TRiskSpecList* GetRiskSpecList(SheetSize* owner)
	{
		return (TRiskSpecList*)(*(long*)owner);
	}

	/// <summary>
	/// The map is initialised in place by ltv. The same pointer is returned so the call can be
	/// chained.
	/// </summary>
	internal static unsafe TItem.TParameterMap* ConstructParameterMap(TItem.TParameterMap* parameterMap)
	{
		ltv((AbilityCollection*)parameterMap);
		return parameterMap;
	}

	internal static unsafe std.abm* ForwardEquationAllocator(std.abm* allocator)
	{
		return allocator;
	}

	internal static unsafe TDynamicEquation* AddressOfEquation(TDynamicEquation* _Ptr)
	{
		return _Ptr;
	}

	internal static unsafe std.abm* GetEquationAllocatorFromValue(std.abo* value)
	{
		return (std.abm*)value;
	}

	internal static unsafe std.abm* GetEquationListAllocator(std.abp* list)
	{
		return (std.abm*)list;
	}

	internal static unsafe void ClearEquationList(std.abp* list)
	{
		luo(list);
	}

	/// <summary>
	/// The equation list is cleared through the same luo call as ClearEquationList, reached by a
	/// pointer cast.
	/// </summary>
	internal static unsafe void DestroyEquationList(TDynamicEquationList* list)
	{
		luo((std.abp*)list);
	}

	internal static unsafe long GetTimeStamp(long* _Time)
	{
		return _time64(_Time);
	}

	internal static unsafe TRiskRow* GetFirstRiskRow(ColumnSpan* rows)
	{
		return (TRiskRow*)(*(long*)rows);
	}

	internal static unsafe long GetTimeValue(long* _Time)
	{
		return _time64(_Time);
	}

	/// <summary>
	/// The total type is held as an int in the row's first 4 bytes. SetTotalType writes the same
	/// slot.
	/// </summary>
	internal static unsafe TSunkRow.TotalType GetTotalType(TSunkRow* row)
	{
		return (TSunkRow.TotalType)(*(int*)row);
	}

	internal static unsafe void SetTotalType(TSunkRow* row, TSunkRow.TotalType NewType)
	{
		*(int*)row = (int)NewType;
	}

	internal static unsafe TSmartRowFormat* GetSmartRowFormat(PrintArea* formats)
	{
		return (TSmartRowFormat*)(*(long*)formats);
	}

	internal static unsafe long GetTimeNow(long* _Time)
	{
		return _time64(_Time);
	}

	internal static unsafe TSmartRowFormat* GetFirstSmartRowFormat(PrintArea* formats)
	{
		return (TSmartRowFormat*)(*(long*)formats);
	}

	internal static unsafe TSection* GetFirstSection(ViewportRect* sections)
	{
		return (TSection*)(*(long*)sections);
	}

	internal static unsafe void delete(void* pointer, void* place, ax.__clr_placement_new_t tag)
	{
	}

	internal static unsafe void* PlacementNew(ulong size, void* _Where, ax.__clr_placement_new_t tag)
	{
		return _Where;
	}

	/// <summary>
	/// Forwards to the extern overload with flag set to true.
	/// </summary>
	internal static unsafe void AddSection(TSectionArray* sections, TSection* Section)
	{
		AddSection(sections, Section, true);
	}

	/// <summary>
	/// The first 8 bytes of function point to an 8-byte block that holds a GCHandle. A null pointer
	/// there skips both steps. Otherwise the handle is freed first and the block second, because
	/// FreeInvokerHandle reads the block.
	/// </summary>
	internal static unsafe void DestroyInflateFunction(TInflateFunction* function)
	{
		mc* invoker = (mc*)(*(long*)function);
		if (invoker != null)
		{
			FreeInvokerHandle(invoker);
			delete((void*)invoker, 8uL);
		}
	}

	/// <summary>
	/// Bit 0 of flags decides whether the invoker's own 8 bytes are freed after its handle is
	/// released. With flags 1 both steps run; with flags 0 only the handle is released. The pointer
	/// is returned either way, and it must not be used after a call with bit 0 set.
	/// </summary>
	internal static unsafe void* DeleteInvoker(mc* invoker, uint flags)
	{
		FreeInvokerHandle(invoker);
		if ((flags & 1) != 0)
		{
			delete((void*)invoker, 8uL);
		}
		return invoker;
	}

	internal static unsafe std.abt* AsBreakdownBase(TDetailedRowBreakdown* breakdown)
	{
		return (std.abt*)breakdown;
	}

	/// <summary>
	/// Releases the inner handle block first, then frees the 56-byte object only when bit 0 of
	/// flags is set. Freeing first would make DestroyInflateFunction read released memory.
	/// </summary>
	internal static unsafe void* DeleteInflateFunction(TInflateFunction* function, uint flags)
	{
		DestroyInflateFunction(function);
		if ((flags & 1) != 0)
		{
			delete((void*)function, 56uL);
		}
		return function;
	}

	/// <summary>
	/// The tree's address is passed twice, once as node store and once as allocator, because both
	/// share that address.
	/// </summary>
	internal static unsafe void ReleaseTree(std.aby* tree)
	{
		maq((std.acg*)tree, (std.acu*)tree);
	}

	/// <summary>
	/// The head node pointer is the tree's first long.
	/// </summary>
	internal static unsafe std.NodeHeadPointer* GetTreeHead(std.xs* tree)
	{
		return (std.NodeHeadPointer*)(*(long*)tree);
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static unsafe bool TreeIteratorEquals(std.aca* iterator, std.aca* _Right)
	{
		return (*(long*)iterator == *(long*)_Right) ? true : false;
	}

	/// <summary>
	/// Elements are 16 bytes and there is no bounds check. _Pos 3 resolves to the buffer start plus
	/// 48.
	/// </summary>
	internal static unsafe TChoiceItem* ChoiceItemAt(std.vt* vector, ulong _Pos)
	{
		return (TChoiceItem*)((long)(_Pos * 16) + *(long*)vector);
	}

	internal static unsafe TChoiceItem* FirstChoiceItem(std.vt* vector)
	{
		return (TChoiceItem*)(*(long*)vector);
	}

	/// <summary>
	/// Elements are 4 bytes; _Pos 5 resolves to the start plus 20. There is no bounds check.
	/// </summary>
	internal static unsafe EQ_TOKEN.TType* TokenTypeAt(std.abx* vector, ulong _Pos)
	{
		return (EQ_TOKEN.TType*)((long)(_Pos * 4) + *(long*)vector);
	}

	internal static unsafe void DestroyTokenTypeVector(std.abx* vector)
	{
		lyh(vector);
	}

	internal static unsafe void DestroyUIntVector(std.abw* vector)
	{
		lzy((std.acx*)vector);
	}

	/// <summary>
	/// Each element is an 8-byte pointer, so _Pos 2 resolves to the start plus 16.
	/// </summary>
	internal static unsafe TRowFormat** RowFormatAt(std.abv* vector, ulong _Pos)
	{
		return (TRowFormat**)((long)(_Pos * 8) + *(long*)vector);
	}

	internal static unsafe void DestroyRowFormatVector(std.abv* vector)
	{
		lyo(vector);
	}

	[SecuritySafeCritical]
	internal static unsafe WeldeMex.Aceit.Librarian.Inflation.AppropriationCache GetAppropriationCache(acc* handle)
	{
		// handle's first 8 bytes hold a GCHandle value. Its Target is cast to AppropriationCache,
		// so a target of another type raises InvalidCastException.
		return (WeldeMex.Aceit.Librarian.Inflation.AppropriationCache)((GCHandle)new IntPtr(*(long*)handle)).Target;
	}

	[SecuritySafeCritical]
	internal static unsafe InflateDelegate GetInflateDelegate(mc* invoker)
	{
		// Same layout as GetAppropriationCache, read as an InflateDelegate.
		return (InflateDelegate)((GCHandle)new IntPtr(*(long*)invoker)).Target;
	}

	/// <summary>
	/// Frees the GCHandle, then zeroes the slot. A later call on the zeroed slot throws when the
	/// zero IntPtr is converted to a GCHandle, instead of freeing the same handle twice.
	/// </summary>
	[DebuggerStepThrough]
	[SecurityCritical]
	internal static unsafe void FreeInvokerHandle(mc* invoker)
	{
		((GCHandle)new IntPtr(*(long*)invoker)).Free();
		*(long*)invoker = 0L;
	}

	internal static unsafe mc* ConstructInvoker(mc* invoker, InflateDelegate t)
	{
		// A normal GCHandle keeps the delegate alive while only unmanaged memory refers to it.
		// Each ConstructInvoker must be paired with FreeInvokerHandle, or the delegate is never
		// collected.
		IntPtr intPtr = (IntPtr)GCHandle.Alloc(t);
		*(long*)invoker = (long)intPtr.ToPointer();
		return invoker;
	}

	/// <summary>
	/// mam fills result, and the same pointer is returned so the call can be chained.
	/// </summary>
	internal static unsafe std.pc* InsertValue(std.NativeBuffer* buffer, std.pc* result, std.pb _Where, int* _Val)
	{
		mam(buffer, result, _Where, _Val);
		return result;
	}

	/// <summary>
	/// Elements are 24 bytes; _Pos 2 resolves to the start plus 48.
	/// </summary>
	internal static unsafe std.ue* IteratorPairAt(std.abu* vector, ulong _Pos)
	{
		return (std.ue*)((long)(_Pos * 24) + *(long*)vector);
	}

	internal static unsafe void DestroyIteratorPairVector(std.abu* vector)
	{
		lyt(vector);
	}

	internal static unsafe AccessCollection.const_iterator* AccessCollectionBegin(AccessCollection* collection, AccessCollection.const_iterator* result)
	{
		lxq((AccessCollection.iterator*)result, collection);
		return result;
	}

	internal static unsafe std.aca* FindInTree(std.ace* tree, std.aca* result, std.NodeHeadPointer* _Keyval)
	{
		*(long*)result = (long)map(tree, _Keyval);
		return result;
	}

	internal static unsafe std.aca* TreeEnd(std.ace* tree, std.aca* result)
	{
		*(long*)result = *(long*)tree;
		return result;
	}

	internal static unsafe void ReleaseTreeMap(std.ace* tree)
	{
		maq((std.acg*)tree, (std.acu*)tree);
	}

	internal static unsafe std.aca* ConstructTreeIterator(std.aca* iterator, std.acf* _Pnode, std.acg* _Plist)
	{
		*(long*)iterator = (long)_Pnode;
		return iterator;
	}

	/// <summary>
	/// storage's first long points to the vector. When it is zero, nothing is released, so tidying
	/// storage that was never filled is harmless. The Tidy helpers for row formats, token types and
	/// uints follow the same pattern.
	/// </summary>
	internal static unsafe void TidyIteratorPairVector(std.ach* storage)
	{
		ulong num = (ulong)(*(long*)storage);
		if (num != 0uL)
		{
			lyt((std.abu*)num);
		}
	}

	internal static unsafe void TidyRowFormatVector(std.aci* storage)
	{
		ulong num = (ulong)(*(long*)storage);
		if (num != 0uL)
		{
			lyo((std.abv*)num);
		}
	}

	internal static unsafe void TidyTokenTypeVector(std.ack* storage)
	{
		ulong num = (ulong)(*(long*)storage);
		if (num != 0uL)
		{
			lyh((std.abx*)num);
		}
	}

	internal static unsafe uint* FirstUInt(std.abz* vector)
	{
		return (uint*)(*(long*)vector);
	}

	internal static unsafe std.acm* ConstructTreeConstIterator(std.acm* iterator, std.acf* _Pnode, std.acg* _Plist)
	{
		*(long*)iterator = (long)_Pnode;
		return iterator;
	}

	internal static unsafe std.acn* GetTokenTypeAllocator(std.abx* vector)
	{
		return (std.acn*)vector;
	}

	internal static unsafe std.acn* CopyTokenTypeAllocator(std.acn* allocator, std.acn* _Al)
	{
		return allocator;
	}

	internal static unsafe void DestroyUIntVectorPair(std.acp* pair)
	{
		lzy((std.acx*)pair);
	}

	internal static unsafe std.acq* GetRowFormatAllocator(std.abv* vector)
	{
		return (std.acq*)vector;
	}

	internal static unsafe std.acq* CopyRowFormatAllocator(std.acq* allocator, std.acq* _Al)
	{
		return allocator;
	}

	internal static unsafe std.acs* GetIteratorPairAllocator(std.abu* vector)
	{
		return (std.acs*)vector;
	}

	internal static unsafe std.acs* CopyIteratorPairAllocator(std.acs* allocator, std.acs* _Al)
	{
		return allocator;
	}

	internal static unsafe AccessCollection.const_iterator* ConstructAccessIterator(AccessCollection.const_iterator* iterator, AccessCollection* Hash)
	{
		lxq((AccessCollection.iterator*)iterator, Hash);
		return iterator;
	}

	internal static unsafe std.acg* GetTreeNodeStore(std.ace* tree)
	{
		return (std.acg*)tree;
	}

	internal static unsafe std.acu* GetTreeNodeAllocator(std.ace* tree)
	{
		return (std.acu*)tree;
	}

	internal static unsafe std.acn* GetTokenTypeAllocatorFromPair(std.acw* pair)
	{
		return (std.acn*)pair;
	}

	internal static unsafe std.acn* TokenTypeAllocatorOfVector(std.abx* vector)
	{
		return (std.acn*)vector;
	}

	internal static unsafe void DestroyTokenTypeRange(std.abx* vector, EQ_TOKEN.TType* _First, EQ_TOKEN.TType* _Last)
	{
	}

	/// <summary>
	/// 4611686018427387903 is the largest ulong divided by 4, so _Count * 4 cannot overflow after
	/// this check.
	/// </summary>
	internal static unsafe EQ_TOKEN.TType* AllocateTokenTypes(std.acn* allocator, ulong _Count)
	{
		if (_Count > 4611686018427387903uL)
		{
			ThrowLengthError();
		}
		ulong num = _Count * 4;
		void* result = ((num >= 4096) ? AllocateLarge(num) : ((num == 0uL) ? null : @new(num)));
		return (EQ_TOKEN.TType*)result;
	}

	internal static unsafe uint* FirstUIntInStorage(std.acx* storage)
	{
		return (uint*)(*(long*)storage);
	}

	internal static unsafe void DestroyUIntStorage(std.acx* storage)
	{
		lzy(storage);
	}

	internal static unsafe std.acq* GetRowFormatAllocatorFromPair(std.acy* pair)
	{
		return (std.acq*)pair;
	}

	internal static unsafe std.acq* RowFormatAllocatorOfVector(std.abv* vector)
	{
		return (std.acq*)vector;
	}

	internal static unsafe void DestroyRowFormatRange(std.abv* vector, TRowFormat** _First, TRowFormat** _Last)
	{
	}

	/// <summary>
	/// 2305843009213693951 is the largest ulong divided by 8, matching the 8-byte pointer elements.
	/// </summary>
	internal static unsafe TRowFormat** AllocateRowFormats(std.acq* allocator, ulong _Count)
	{
		if (_Count > 2305843009213693951uL)
		{
			ThrowLengthError();
		}
		ulong num = _Count * 8;
		void* result = ((num >= 4096) ? AllocateLarge(num) : ((num == 0uL) ? null : @new(num)));
		return (TRowFormat**)result;
	}

	internal static unsafe std.acs* GetIteratorPairAllocatorFromPair(std.acz* pair)
	{
		return (std.acs*)pair;
	}

	internal static unsafe std.acs* IteratorPairAllocatorOfVector(std.abu* vector)
	{
		return (std.acs*)vector;
	}

	/// <summary>
	/// Same 24-byte bound as AllocateKindNodes, for 24-byte iterator pairs.
	/// </summary>
	internal static unsafe std.ue* AllocateIteratorPairs(std.acs* allocator, ulong _Count)
	{
		if (_Count > 768614336404564650uL)
		{
			ThrowLengthError();
		}
		ulong num = _Count * 24;
		void* result = ((num >= 4096) ? AllocateLarge(num) : ((num == 0uL) ? null : @new(num)));
		return (std.ue*)result;
	}

	internal static unsafe std.acu* GetTreeNodeAllocatorFromPair(std.ada* pair)
	{
		return (std.acu*)pair;
	}

	/// <summary>
	/// Stores the head node made by mbb into the tree's first long. GetTreeHead and TreeEnd read
	/// that long, so this must run before either of them.
	/// </summary>
	internal static unsafe void InitializeTreeHead(std.ace* tree)
	{
		*(long*)tree = (long)mbb((std.acu*)tree);
	}

	internal static unsafe void TidyUIntVector(std.adb* storage)
	{
		ulong num = (ulong)(*(long*)storage);
		if (num != 0uL)
		{
			lzy((std.acx*)num);
		}
	}

	internal static unsafe std.acn* TokenTypeAllocatorOfPair(std.acw* pair)
	{
		return (std.acn*)pair;
	}

	internal static unsafe std.adc* GetUIntAllocator(std.acx* storage)
	{
		return (std.adc*)storage;
	}

	internal static unsafe std.adc* CopyUIntAllocator(std.adc* allocator, std.adc* _Al)
	{
		return allocator;
	}

	internal static unsafe std.acq* RowFormatAllocatorOfPair(std.acy* pair)
	{
		return (std.acq*)pair;
	}

	internal static unsafe std.acs* IteratorPairAllocatorOfPair(std.acz* pair)
	{
		return (std.acs*)pair;
	}

	internal static unsafe std.adc* GetUIntAllocatorFromPair(std.adf* pair)
	{
		return (std.adc*)pair;
	}

	internal static unsafe std.adc* UIntAllocatorOfStorage(std.acx* storage)
	{
		return (std.adc*)storage;
	}

	internal static unsafe void DestroyUIntRange(std.acx* storage, uint* _First, uint* _Last)
	{
	}

	/// <summary>
	/// Same 4-byte bound and size routing as AllocateTokenTypes.
	/// </summary>
	internal static unsafe uint* AllocateUInts(std.adc* allocator, ulong _Count)
	{
		if (_Count > 4611686018427387903uL)
		{
			ThrowLengthError();
		}
		ulong num = _Count * 4;
		void* result = ((num >= 4096) ? AllocateLarge(num) : ((num == 0uL) ? null : @new(num)));
		return (uint*)result;
	}

	internal static unsafe std.adc* UIntAllocatorOfPair(std.adf* pair)
	{
		return (std.adc*)pair;
	}

	internal static unsafe std.NodeIteratorBase* ConvertListIterator(std.NodeIteratorBase* iterator, std.ListIterator* _It)
	{
		*(long*)iterator = *(long*)_It;
		return iterator;
	}

	/// <summary>
	/// The vector's address is passed as its allocator. The position mbw returns is passed back
	/// unchanged; MoveRowFormats, MoveIteratorPairs and MoveUInts work the same way.
	/// </summary>
	internal static unsafe EQ_TOKEN.TType* MoveTokenTypes(std.abx* vector, EQ_TOKEN.TType* _First, EQ_TOKEN.TType* _Last, EQ_TOKEN.TType* _Dest)
	{
		return mbw(_First, _Last, _Dest, (std.acn*)vector);
	}

	internal static unsafe TRowFormat** MoveRowFormats(std.abv* vector, TRowFormat** _First, TRowFormat** _Last, TRowFormat** _Dest)
	{
		return mbz(_First, _Last, _Dest, (std.acq*)vector);
	}

	internal static unsafe std.ue* MoveIteratorPairs(std.abu* vector, std.ue* _First, std.ue* _Last, std.ue* _Dest)
	{
		return mce(_First, _Last, _Dest, (std.acs*)vector);
	}

	internal static unsafe std.acg* ForwardTreeNodeStore(std.acg* _Val)
	{
		return _Val;
	}

	internal static unsafe void DestroyTokenTypes(EQ_TOKEN.TType* _First, EQ_TOKEN.TType* _Last, std.acn* _Al)
	{
	}

	internal static unsafe uint* UnfancyUInt(uint* _Ptr)
	{
		return _Ptr;
	}

	internal static unsafe uint* MoveUInts(std.acx* storage, uint* _First, uint* _Last, uint* _Dest)
	{
		return mcl(_First, _Last, _Dest, (std.adc*)storage);
	}

	internal static unsafe void DestroyRowFormats(TRowFormat** _First, TRowFormat** _Last, std.acq* _Al)
	{
	}

	internal static unsafe void DestroyUInts(uint* _First, uint* _Last, std.adc* _Al)
	{
	}

	internal static unsafe void ReleaseHashAllocator(std.adi* allocator)
	{
	}

	/// <summary>
	/// Copies only the 8-byte node pointer, because both iterator kinds share that layout.
	/// </summary>
	internal static unsafe std.NodeIteratorBase* ConvertToNodeIterator(std.ListIterator* iterator, std.NodeIteratorBase* result)
	{
		*(long*)result = *(long*)iterator;
		return result;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static unsafe bool NodeIteratorNotEqual(std.NodeIteratorBase* iterator, std.NodeIteratorBase* _Right)
	{
		return (*(long*)iterator != *(long*)_Right) ? true : false;
	}

	internal static unsafe int* NodeIteratorValue(std.NodeIteratorBase* iterator)
	{
		// The int value lies 28 bytes into the node. For a node at 0x2000 this returns 0x201C.
		return (int*)(*(long*)iterator + 28L);
	}

	/// <summary>
	/// The insert result stores _Ptr in its first 8 bytes; buffer is not read.
	/// </summary>
	internal static unsafe std.pc* MakeInsertResult(std.NativeBuffer* buffer, std.pc* result, int* _Ptr)
	{
		*(long*)result = (long)_Ptr;
		return result;
	}

	internal static unsafe std.acg* TreeNodeStoreOf(std.ace* tree)
	{
		return (std.acg*)tree;
	}

	/// <summary>
	/// Tree nodes are 64 bytes. 288230376151711743 is the largest ulong divided by 64, the same
	/// value that TreeMaxSize reports.
	/// </summary>
	internal static unsafe std.acf* AllocateTreeNodes(std.acu* allocator, ulong _Count)
	{
		if (_Count > 288230376151711743uL)
		{
			ThrowLengthError();
		}
		ulong num = _Count * 64;
		void* result = ((num >= 4096) ? AllocateLarge(num) : ((num == 0uL) ? null : @new(num)));
		return (std.acf*)result;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static unsafe bool NodeIteratorEquals(std.NodeIteratorBase* iterator, std.NodeIteratorBase* _Right)
	{
		return (*(long*)iterator == *(long*)_Right) ? true : false;
	}

	internal static unsafe void ValidateRange(std.ListIterator* _First, std.ListIterator* _Last)
	{
	}

	internal static unsafe std.acn* ForwardTokenTypeAllocator(std.acn* _Arg)
	{
		return _Arg;
	}

	internal static unsafe EQ_TOKEN.TType* UnwrapTokenTypeIterator(EQ_TOKEN.TType** _It)
	{
		// Reads the raw element pointer stored in the iterator's first 8 bytes.
		return (EQ_TOKEN.TType*)(*(long*)_It);
	}

	internal static unsafe std.acq* ForwardRowFormatAllocator(std.acq* _Arg)
	{
		return _Arg;
	}

	internal static unsafe TRowFormat** UnwrapRowFormatIterator(TRowFormat*** _It)
	{
		return (TRowFormat**)(*(long*)_It);
	}

	internal static unsafe std.acs* ForwardIteratorPairAllocator(std.acs* _Arg)
	{
		return _Arg;
	}

	internal static unsafe std.ue* UnwrapIteratorPairIterator(std.ue** _It)
	{
		return (std.ue*)(*(long*)_It);
	}

	/// <summary>
	/// Frees one 64-byte tree node, the size AllocateTreeNodes uses per node.
	/// </summary>
	internal static unsafe void FreeTreeNode(std.acu* _Al, std.acf* _Ptr)
	{
		delete((void*)_Ptr, 64uL);
	}

	internal static unsafe std.adc* ForwardUIntAllocator(std.adc* _Arg)
	{
		return _Arg;
	}

	internal static unsafe uint* UnwrapUIntIterator(uint** _It)
	{
		return (uint*)(*(long*)_It);
	}

	internal static unsafe std.ue* UnfancyIteratorPair(std.ue* _Ptr)
	{
		return _Ptr;
	}

	internal static unsafe void DestroyIteratorPair(std.acs* allocator, std.ue* _Ptr)
	{
		// The pair's contents are released through kcu. Its 24 bytes are not freed here; that is
		// left to the owning vector's storage.
		kcu(_Ptr);
	}

	internal static unsafe void CopyTreeNodePointer(std.acf** _Obj, std.acf** source)
	{
		*(long*)_Obj = *(long*)source;
	}

	internal static unsafe void DestroyInt(std.nl* allocator, int* _Ptr)
	{
	}

	internal static unsafe std.acg* AddressOfTreeNodeStore(std.acg* _Val)
	{
		return _Val;
	}

	/// <summary>
	/// kcu always runs. The pair's own 24 bytes are freed only when bit 0 of flags is set, and the
	/// pointer is returned either way.
	/// </summary>
	internal static unsafe void* DeleteIteratorPair(std.ue* pair, uint flags)
	{
		kcu(pair);
		if ((flags & 1) != 0)
		{
			delete((void*)pair, 24uL);
		}
		return pair;
	}

	internal static unsafe void ReleaseHashList(std.adq* list)
	{
	}

	internal static unsafe void ReleaseTreeAllocator(std.ads* allocator)
	{
	}

	internal static unsafe void ReleaseTreeNodeAllocator(std.adt* allocator)
	{
	}

	internal static unsafe std.NodeHeadPointer* ForwardNodeHead(std.NodeHeadPointer* _Val)
	{
		return _Val;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static unsafe bool CompareKeysLess(std.wv* comparer, std.NodeHeadPointer* _Left, std.NodeHeadPointer* _Right)
	{
		// A result from mfx below zero means less. Zero, meaning equal keys, gives false, which
		// keeps the ordering strict. The comparer argument is not read, and KeyLess does the same
		// test.
		return (mfx(_Left, _Right) < 0) ? true : false;
	}

	internal static unsafe std.wv* GetTreeComparer(std.ace* tree)
	{
		return (std.wv*)tree;
	}

	internal static unsafe std.acu* ForwardTreeNodeAllocator(std.acu* allocator)
	{
		return allocator;
	}

	internal static unsafe std.NodeHeadPointer* AddressOfNodeHead(std.NodeHeadPointer* _Val)
	{
		return _Val;
	}

	internal static unsafe void DestroyTreeStorage(std.adz* storage)
	{
		mdr((std.adv*)storage);
	}

	internal static unsafe std.wv* GetTreeComparerFromValue(std.adh* value)
	{
		return (std.wv*)value;
	}

	internal static unsafe ulong TreeMaxSize(std.ace* tree)
	{
		return 288230376151711743uL;
	}

	internal static unsafe std.acu* TreeNodeAllocatorOf(std.ace* tree)
	{
		return (std.acu*)tree;
	}

	internal static unsafe ulong TreeNodeAllocatorMaxSize(std.acu* allocator)
	{
		return 288230376151711743uL;
	}

	internal static unsafe std.acu* TreeNodeAllocatorOfPair(std.ada* pair)
	{
		return (std.acu*)pair;
	}

	internal static unsafe std.NodeHeadPointer* MoveNodeHead(std.NodeHeadPointer* _Arg)
	{
		return _Arg;
	}

	internal static unsafe std.aca* ForwardTreeIterator(std.aca* _Arg)
	{
		return _Arg;
	}

	internal static unsafe EQ_TOKEN.TType* UnfancyTokenType(EQ_TOKEN.TType* _Ptr)
	{
		return _Ptr;
	}

	internal static unsafe EQ_TOKEN.TType* ReadTokenTypePointer(EQ_TOKEN.TType** _Val)
	{
		return (EQ_TOKEN.TType*)(*(long*)_Val);
	}

	internal static unsafe TRowFormat** UnfancyRowFormat(TRowFormat** _Ptr)
	{
		return _Ptr;
	}

	internal static unsafe TRowFormat** ReadRowFormatPointer(TRowFormat*** _Val)
	{
		return (TRowFormat**)(*(long*)_Val);
	}

	/// <summary>
	/// The old node is returned before being replaced, and the caller takes responsibility for it.
	/// </summary>
	internal static unsafe std.acf* ExchangeTreeNode(std.acf** _Val, std.acf** _New_val)
	{
		long num = *(long*)_Val;
		*(long*)_Val = *(long*)_New_val;
		return (std.acf*)num;
	}

	internal static unsafe void DestroyTreeNodePointer(std.acf** _Obj)
	{
	}

	internal static unsafe uint* AddressOfUInt(uint* _Ptr)
	{
		return _Ptr;
	}

	internal static unsafe uint* ReadUIntPointer(uint** _Val)
	{
		return (uint*)(*(long*)_Val);
	}

	internal static unsafe std.acf** AddressOfTreeNodePointer(std.acf** _Val)
	{
		return _Val;
	}

	internal static unsafe void* VoidifyTreeNodePointer(std.acf** _It)
	{
		return _It;
	}

	internal static unsafe std.acf** ForwardTreeNodePointer(std.acf** _Arg)
	{
		return _Arg;
	}

	/// <summary>
	/// Like ExchangeTreeNode, but the replacement comes through a void*, so a null slot can be
	/// written.
	/// </summary>
	internal static unsafe std.acf* ExchangeTreeNodeWithNull(std.acf** _Val, void** _New_val)
	{
		long num = *(long*)_Val;
		*(long*)_Val = *(long*)_New_val;
		return (std.acf*)num;
	}

	internal static unsafe void ConstructInt(std.NodeAllocatorBase* allocator, int* _Ptr, int* value)
	{
		*_Ptr = *value;
	}

	internal static unsafe std.acf** MoveTreeNodePointer(std.acf** _Arg)
	{
		return _Arg;
	}

	internal static unsafe void AssignTreeNodePointer(std.acf** _Obj, std.acf** source)
	{
		*(long*)_Obj = *(long*)source;
	}

	internal static unsafe std.acf** AsTreeNodePointerReference(std.acf** _Arg)
	{
		return _Arg;
	}

	internal static unsafe EQ_TOKEN.TType* ForwardTokenType(EQ_TOKEN.TType* _Arg)
	{
		return _Arg;
	}

	internal static unsafe void ConstructTokenType(std.acn* allocator, EQ_TOKEN.TType* _Ptr, EQ_TOKEN.TType* value)
	{
		*(int*)_Ptr = *(int*)value;
	}

	internal static unsafe TRowFormat** ForwardRowFormat(TRowFormat** _Arg)
	{
		return _Arg;
	}

	internal static unsafe void ConstructRowFormat(std.acq* allocator, TRowFormat** _Ptr, TRowFormat** value)
	{
		*(long*)_Ptr = *(long*)value;
	}

	internal static unsafe std.ue* ForwardIteratorPair(std.ue* _Arg)
	{
		return _Arg;
	}

	/// <summary>
	/// Unlike the other construct helpers, which copy raw bytes, the 24-byte pair is built through
	/// kcr.
	/// </summary>
	internal static unsafe void ConstructIteratorPair(std.acs* allocator, std.ue* _Ptr, std.ue* value)
	{
		kcr(_Ptr, value);
	}

	internal static unsafe uint* ForwardUInt(uint* _Arg)
	{
		return _Arg;
	}

	internal static unsafe void ConstructUInt(std.adc* allocator, uint* _Ptr, uint* value)
	{
		*(int*)_Ptr = *(int*)value;
	}

	internal static unsafe void* VoidifyTokenType(EQ_TOKEN.TType* _It)
	{
		return _It;
	}

	internal static unsafe void* VoidifyRowFormat(TRowFormat** _It)
	{
		return _It;
	}

	internal static unsafe void* VoidifyIteratorPair(std.ue* _It)
	{
		return _It;
	}

	internal static unsafe void* VoidifyUInt(uint* _It)
	{
		return _It;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static unsafe bool KeyLess(std.NodeHeadPointer* _Left, std.NodeHeadPointer* _Right)
	{
		return (mfx(_Left, _Right) < 0) ? true : false;
	}

	/// <summary>
	/// Always returns null; the iterator is not tied to a container.
	/// </summary>
	internal static unsafe std._Container_base0* GetContainer(std._Iterator_base0* iterator)
	{
		return null;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static unsafe bool IsSpecialMethod(TICE* ice, int Meth)
	{
		// True only for Meth 6, 7, 8, 10 or 11. Every other value, including 9, gives false. ice
		// is not read.
		return (Meth == 11 || Meth == 10 || Meth == 6 || Meth == 7 || Meth == 8) ? true : false;
	}
}
