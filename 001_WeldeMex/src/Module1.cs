/*
 * Helpers for native data laid out in memory. Most helpers treat a structure as beginning with one
 * 64-bit pointer, and they read, write, compare, zero or advance that pointer by a fixed byte
 * stride. Managed objects are tied to native slots through GCHandles, used in this order:
 * AllocGCHandle, then set or get the target, then FreeGCHandle. ANSI strings live in unmanaged
 * HGlobal memory. Node and element storage follows one size rule: zero bytes gives null, 1 to 4095
 * bytes uses @new, and 4096 or more uses AllocateAligned, with count-to-byte conversions guarded
 * against ulong overflow. Teardown helpers forward to container routines such as FreeTreeNodes,
 * FreeListNodes and DestroyInflationTableVec, and the static FlagValue is shared through GetFlag
 * and SetFlag.
 */
using System;
using System.Diagnostics;
using System.Runtime.InteropServices;
using System.Security;

using std;

internal unsafe partial class Module1
{
	/// <summary>
	/// Reads the record's first eight bytes as a TError pointer; no other field of the record is
	/// touched.
	/// </summary>
	internal static TError* LoadErrorPointer(RawRecordAm* record)
	{
		return *(TError**)record;
	}

	/// <summary>
	/// Compares the stored addresses, not the TError contents, so two records pointing at distinct
	/// but identical errors compare unequal.
	/// </summary>
	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool PointerValuesEqual(RawRecordAm* record, RawRecordAm* Right)
	{
		return *(long*)record == *(long*)Right;
	}

	/// <summary>
	/// The slot must already hold a handle from AllocGCHandle, because a zeroed slot cannot be
	/// turned back into a GCHandle. Only the handle's target changes, and the slot value stays the
	/// same. Returns the slot so calls can be chained.
	/// </summary>
	[SecurityCritical]
	[DebuggerStepThrough]
	internal static GCHandleSlot* SetGCHandleTarget(GCHandleSlot* slot, object t)
	{
		IntPtr intPtr = new IntPtr(*(long*)slot);
		GCHandle gCHandle = (GCHandle)intPtr;
		gCHandle.Target = t;
		return slot;
	}

	/// <summary>
	/// Frees the handle, then writes zero into the slot, so a later Free or Get on the same slot
	/// fails instead of reaching a released handle. Call it once for each AllocGCHandle.
	/// </summary>
	[DebuggerStepThrough]
	[SecurityCritical]
	internal static void FreeGCHandle(GCHandleSlot* slot)
	{
		IntPtr intPtr = new IntPtr(*(long*)slot);
		GCHandle gCHandle = (GCHandle)intPtr;
		gCHandle.Free();
		*(long*)slot = 0L;
	}

	/// <summary>
	/// Allocates a handle with no target and stores its raw value in the slot; SetGCHandleTarget or
	/// SetGCHandleTargetFrom fill in the target later. Whatever the slot held before is overwritten
	/// without being freed.
	/// </summary>
	[SecuritySafeCritical]
	[DebuggerStepThrough]
	internal static GCHandleSlot* AllocGCHandle(GCHandleSlot* slot)
	{
		IntPtr intPtr = (IntPtr)GCHandle.Alloc(null);
		*(void**)slot = intPtr.ToPointer();
		return slot;
	}

	/// <summary>
	/// Returns node unchanged; head is never read.
	/// </summary>
	internal static NodePointer* ReturnSecondPointer(NodeHeadPointer* head, NodePointer* node)
	{
		return node;
	}

	/// <summary>
	/// Reads the object referenced by source's handle and points slot's own handle at it. Both
	/// handles then reference the same object, but they stay separate handles, and each still needs
	/// its own FreeGCHandle.
	/// </summary>
	internal static GCHandleSlot* SetGCHandleTargetFrom(GCHandleSlot* slot, GCHandleSlot* source)
	{
		object target = GetGCHandleTarget(source);
		IntPtr intPtr = new IntPtr(*(long*)slot);
		GCHandle gCHandle = (GCHandle)intPtr;
		gCHandle.Target = target;
		return slot;
	}

	/// <summary>
	/// Yields null when the handle was allocated but no target has been set yet.
	/// </summary>
	[SecuritySafeCritical]
	internal static object GetGCHandleTarget(GCHandleSlot* slot)
	{
		IntPtr intPtr = new IntPtr(*(long*)slot);
		GCHandle gCHandle = (GCHandle)intPtr;
		return gCHandle.Target;
	}

	internal static void ReleaseFakeProxy(_Fake_proxy_ptr_impl* proxy)
	{
	}

	/// <summary>
	/// Returns proxy as given; allocator and container are ignored.
	/// </summary>
	internal static _Fake_proxy_ptr_impl* InitFakeProxy(_Fake_proxy_ptr_impl* proxy, _Fake_allocator* allocator, _Container_base0* container)
	{
		return proxy;
	}

	internal static NodePointer* PassThroughPointer(NodePointer* _Arg)
	{
		return _Arg;
	}

	internal static NodePointer* PassThroughNode(NodePointer* node)
	{
		return node;
	}

	/// <summary>
	/// Only the first eight bytes are zeroed; nothing beyond them is cleared.
	/// </summary>
	internal static ProxyBase._Bxty* ClearBxtyPointer(ProxyBase._Bxty* whole)
	{
		*(long*)whole = 0L;
		return whole;
	}

	internal static void ReleaseContainerBase(_Container_base0* container, _Fake_allocator* allocator)
	{
	}

	internal static void ReleaseBxty(ProxyBase._Bxty* whole)
	{
	}

	internal static void ReleaseProxyBase(ProxyBase* proxy)
	{
	}

	internal static void ReleaseContainerBaseRef(ContainerBase* container)
	{
	}

	internal static void ReleaseCharPointer(sbyte** _Obj)
	{
	}

	/// <summary>
	/// Releases the buffer made by AssignAnsiString and then zeroes the slot, so
	/// GetAnsiStringPointer afterwards returns null.
	/// </summary>
	internal static void FreeAnsiString(AnsiString* str)
	{
		IntPtr intPtr = new IntPtr(*(long*)str);
		Marshal.FreeHGlobal(intPtr);
		*(long*)str = 0L;
	}

	/// <summary>
	/// Stores a null-terminated ANSI copy in HGlobal memory. A null Value is stored as an allocated
	/// empty string, so after this call the slot is never null: AssignAnsiString(s, null) followed
	/// by GetAnsiStringPointer(s) points at a single terminating zero byte. Release the buffer with
	/// FreeAnsiString.
	/// </summary>
	internal static AnsiString* AssignAnsiString(AnsiString* str, string Value)
	{
		*(long*)str = 0L;
		if (Value != null)
		{
			IntPtr intPtr = Marshal.StringToHGlobalAnsi(Value);
			*(long*)str = (long)intPtr;
		}
		else
		{
			IntPtr intPtr2 = Marshal.StringToHGlobalAnsi(string.Empty);
			*(long*)str = (long)intPtr2;
		}
		return str;
	}

	/// <summary>
	/// The pointer is valid only between AssignAnsiString and FreeAnsiString.
	/// </summary>
	internal static sbyte* GetAnsiStringPointer(AnsiString* str)
	{
		return *(sbyte**)str;
	}

	/// <summary>
	/// memmove copies overlapping source and destination ranges correctly; _Count is in bytes, and
	/// the destination is returned.
	/// </summary>
	internal static sbyte* CopyBytes(sbyte* _First1, sbyte* _First2, ulong _Count)
	{
		memmove((void*)_First1, (void*)_First2, _Count);
		return _First1;
	}

	/// <summary>
	/// Reports the largest ulong whatever node is passed.
	/// </summary>
	internal static ulong MaxSizeOf(NodePointer* node)
	{
		return ulong.MaxValue;
	}

	internal static NodePointer* CastToNodePointer(ContainerBase* container)
	{
		return (NodePointer*)container;
	}

	internal static NodePointer* CastHeadToNodePointer(NodeHeadPointer* head)
	{
		return (NodePointer*)head;
	}

	/// <summary>
	/// Returns a pointer rather than a value, so the caller can tell which operand won. Ties go to
	/// _Left: with *_Left = 5 and *_Right = 5, the &gt;= test picks _Left.
	/// </summary>
	internal static ulong* MaxPointer(ulong* _Left, ulong* _Right)
	{
		ulong* result;
		if (*_Left >= *_Right)
		{
			result = _Left;
		}
		else
		{
			result = _Right;
		}
		return result;
	}

	/// <summary>
	/// Ties also return _Left, because 5 &gt;= 5 holds in the comparison on *_Right; only a
	/// strictly smaller *_Right selects _Right.
	/// </summary>
	internal static ulong* MinPointer(ulong* _Left, ulong* _Right)
	{
		ulong* result;
		if (*_Right >= *_Left)
		{
			result = _Left;
		}
		else
		{
			result = _Right;
		}
		return result;
	}

	internal static long GetMaxLong()
	{
		return long.MaxValue;
	}

	/// <summary>
	/// Returns long.MaxValue widened to ulong (9223372036854775807), which is half the ulong range;
	/// head is ignored.
	/// </summary>
	internal static ulong GetMaxSizeValue(NodeHeadPointer* head)
	{
		return 9223372036854775807ul;
	}

	internal static NodePointer* ConvertGbToNode(ContainerBase* container)
	{
		return (NodePointer*)container;
	}

	internal static NodePointer* ConvertHeadToNode(NodeHeadPointer* head)
	{
		return (NodePointer*)head;
	}

	internal static void* AllocateBytes(ulong _Bytes)
	{
		return @new(_Bytes);
	}

	internal static void* AllocateBytesChecked(ulong _Bytes)
	{
		if (_Bytes >= 4096ul)
		{
			return AllocateAligned(_Bytes);
		}
		if (_Bytes != 0ul)
		{
			return @new(_Bytes);
		}
		return null;
	}

	internal static ulong IdentityCount(ulong _Count)
	{
		return _Count;
	}

	/// <summary>
	/// Uses the same routing as AllocateBytesChecked, with _Count taken directly as a byte count;
	/// node is not used.
	/// </summary>
	internal static sbyte* AllocateArray(NodePointer* node, ulong _Count)
	{
		void* result;
		if (_Count >= 4096ul)
		{
			result = AllocateAligned(_Count);
		}
		else if (_Count != 0ul)
		{
			result = @new(_Count);
		}
		else
		{
			result = null;
		}
		return (sbyte*)result;
	}

	internal static void ResetContainerBase(_Container_base0* container)
	{
	}

	internal static void CopyByte(sbyte* _Left, sbyte* _Right)
	{
		*_Left = *_Right;
	}

	/// <summary>
	/// Allocates nothing; it returns _Where unchanged and ignores _Size.
	/// </summary>
	internal static void* PlacementNew(ulong _Size, void* _Where)
	{
		return _Where;
	}

	internal static void* ToVoidPointer(sbyte** _It)
	{
		return _It;
	}

	internal static sbyte** PassThroughCharPtr(sbyte** _Val)
	{
		return _Val;
	}

	internal static sbyte** PassThroughCharPtrArg(sbyte** _Arg)
	{
		return _Arg;
	}

	/// <summary>
	/// Copies the eight-byte pointer value itself, not the characters it points to.
	/// </summary>
	internal static void CopyCharPointer(sbyte** _Obj, sbyte** source)
	{
		*(long*)_Obj = *(long*)source;
	}

	internal static ulong IdentityLength(ulong _Len)
	{
		return _Len;
	}

	internal static sbyte* PassThroughBytePointer(sbyte* _Ptr)
	{
		return _Ptr;
	}

	/// <summary>
	/// Compares the node addresses in the first eight bytes, so two iterators differ exactly when
	/// they refer to different nodes.
	/// </summary>
	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool IteratorNotEquals(ListIterator* iterator, ListIterator* _Right)
	{
		return *(long*)iterator != *(long*)_Right;
	}

	/// <summary>
	/// Moves the iterator to the next node in place through IncrementNodeIterator and returns the
	/// same iterator pointer.
	/// </summary>
	internal static ListIterator* NormalizeIterator(ListIterator* iterator)
	{
		IncrementNodeIterator((NodeIteratorBase*)iterator);
		return iterator;
	}

	/// <summary>
	/// Reads the iterator's current node address and returns the address 28 bytes into that node as
	/// an int pointer. The iterator must refer to a real node, because a zero address would give an
	/// invalid pointer.
	/// </summary>
	internal static int* GetIteratorOffset28(ListIterator* iterator)
	{
		return (int*)(*(byte**)iterator + 28);
	}

	internal static TErrorList* LoadErrorListPointer(RawRecordAn* record)
	{
		return *(TErrorList**)record;
	}

	/// <summary>
	/// Starts the iterator at the node address held in the head's first eight bytes.
	/// </summary>
	internal static ListIterator* CopyIteratorFrom(ListHead* head, ListIterator* iterator)
	{
		*(long*)iterator = *(long*)head;
		return iterator;
	}

	/// <summary>
	/// Stores node as the iterator's position; list is ignored, so no link to an owning list is
	/// recorded.
	/// </summary>
	internal static ListIterator* InitIterator(ListIterator* iterator, NodeRef* node, NodeList* list)
	{
		*(NodeRef**)iterator = node;
		return iterator;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool IteratorEquals(ListIterator* iterator, ListIterator* _Right)
	{
		return *(long*)iterator == *(long*)_Right;
	}

	internal static NodeIteratorBase* InitNodeIterator(NodeIteratorBase* iterator, NodeRef* _Pnode, NodeList* _Plist)
	{
		*(NodeRef**)iterator = _Pnode;
		return iterator;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool ErrorListEquals(RawRecordAn* record, RawRecordAn* Right)
	{
		return *(long*)record == *(long*)Right;
	}

	internal static TErrorList* LoadErrorList(RawRecordAn* record)
	{
		return *(TErrorList**)record;
	}

	/// <summary>
	/// After zeroing, the iterator equals only other zeroed iterators.
	/// </summary>
	internal static TreeIterator* ResetIteratorPointer(TreeIterator* iterator)
	{
		*(long*)iterator = 0L;
		return iterator;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool TreeIteratorNotEquals(TreeIterator* iterator, TreeIterator* _Right)
	{
		return *(long*)iterator != *(long*)_Right;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool TreeIteratorEquals(TreeIterator* iterator, TreeIterator* _Right)
	{
		return *(long*)iterator == *(long*)_Right;
	}

	/// <summary>
	/// Advances in place through IncrementTreeIterator, viewing the iterator's storage as a
	/// TreeHead.
	/// </summary>
	internal static TreeIterator* NormalizeTreeIterator(TreeIterator* iterator)
	{
		IncrementTreeIterator((TreeHead*)iterator);
		return iterator;
	}

	/// <summary>
	/// Reads the node address from the iterator and returns the address 32 bytes past the start of
	/// that node.
	/// </summary>
	internal static TError* GetTreeValuePointer(TreeIterator* iterator)
	{
		return (TError*)(*(byte**)iterator + 32);
	}

	internal static TreeHead* ClearTreeHead(TreeHead* head)
	{
		*(long*)head = 0L;
		return head;
	}

	internal static void ReleaseIteratorBase(_Iterator_base0* iterator, void* argument)
	{
	}

	/// <summary>
	/// Records _Pnode only; _Plist is ignored.
	/// </summary>
	internal static TreeHead* InitTreeHead(TreeHead* head, TreeNode* _Pnode, TreeNodeList* _Plist)
	{
		*(TreeNode**)head = _Pnode;
		return head;
	}

	internal static TreeIterator* InitTreeIterator(TreeIterator* iterator, TreeNode* node, TreeNodeList* list)
	{
		*(TreeNode**)iterator = node;
		return iterator;
	}

	internal static TreeIterator* CopyTreeHeadToIterator(TreeHeadRef* head, TreeIterator* iterator)
	{
		*(long*)iterator = *(long*)head;
		return iterator;
	}

	internal static TreeNodeList* PassThroughTreeNodeList(TreeNodeList* _Val)
	{
		return _Val;
	}

	internal static TreeNodeList* CastTreeHeadToNodeList(TreeHeadRef* head)
	{
		return (TreeNodeList*)head;
	}

	internal static ArgHolder* PassThroughArgHolder(ArgHolder* _Arg)
	{
		return _Arg;
	}

	internal static NodeAllocator* PassThroughAllocator(NodeAllocator* allocator)
	{
		return allocator;
	}

	/// <summary>
	/// Converts a count to bytes at 160 bytes per element. 115292150460684697 is the largest count
	/// whose product fits in a ulong: 115292150460684697 × 160 = 18446744073709551520. Any larger
	/// count goes to ThrowBadArrayLength before the multiplication.
	/// </summary>
	internal static ulong ScaleCount160(ulong _Count)
	{
		if (_Count > 115292150460684697ul)
		{
			ThrowBadArrayLength();
		}
		return _Count * 160ul;
	}

	internal static TreeNode* AllocateTreeNodes(NodeAllocator* allocator, ulong _Count)
	{
		if (_Count > 115292150460684697ul)
		{
			ThrowBadArrayLength();
		}
		ulong num = _Count * 160ul;
		void* result;
		if (num >= 4096ul)
		{
			result = AllocateAligned(num);
		}
		else if (num != 0ul)
		{
			result = @new(num);
		}
		else
		{
			result = null;
		}
		return (TreeNode*)result;
	}

	internal static void* ToVoidTreeNodePointer(TreeNode** _It)
	{
		return _It;
	}

	internal static TreeNode** PassThroughTreeNodePtr(TreeNode** _Val)
	{
		return _Val;
	}

	internal static TreeNode** PassThroughTreeNodePtrArg(TreeNode** _Arg)
	{
		return _Arg;
	}

	internal static void CopyTreeNodePointer(TreeNode** _Obj, TreeNode** source)
	{
		*(long*)_Obj = *(long*)source;
	}

	/// <summary>
	/// Treats the head's own storage as the allocator and stores the node returned by
	/// BuyTreeHeadNode in the first eight bytes, overwriting any earlier pointer.
	/// </summary>
	internal static void AssignTreeHeadFromAllocator(TreeHeadRef* head)
	{
		*(TreeNode**)head = BuyTreeHeadNode((NodeAllocator*)head);
	}

	internal static TreeNodeList* PassThroughTreeNodeListValue(TreeNodeList* _Val)
	{
		return _Val;
	}

	internal static TreeNodeList* CastTreeHeadToNodeListNode(TreeHeadRef* head)
	{
		return (TreeNodeList*)head;
	}

	/// <summary>
	/// Calls DestroyError with flags 0; allocator is unused.
	/// </summary>
	internal static void ClearErrorPointer(NodeAllocator* allocator, TError* _Ptr)
	{
		DestroyError(_Ptr, 0u);
	}

	internal static TError* PassThroughError(TError* _Val)
	{
		return _Val;
	}

	/// <summary>
	/// Stores *_New_val into *_Val and returns the previous pointer. For example, with *_Val = A
	/// and *_New_val = B, *_Val becomes B and A is returned.
	/// </summary>
	internal static TreeNode* ExchangeTreeNodePointer(TreeNode** _Val, TreeNode** _New_val)
	{
		long result = *(long*)_Val;
		*(long*)_Val = *(long*)_New_val;
		return (TreeNode*)result;
	}

	internal static void ReleaseTreeNodePointer(TreeNode** _Obj)
	{
	}

	/// <summary>
	/// Releases one 160-byte block, the size AllocateTreeNodes requests for a single node.
	/// </summary>
	internal static void DeallocateTreeNodes(NodeAllocator* _Al, TreeNode* _Ptr)
	{
		@delete((void*)_Ptr, 160ul);
	}

	internal static NodeAllocator* CastAllocatorBaseToAllocator(AllocatorBase* allocator)
	{
		return (NodeAllocator*)allocator;
	}

	internal static NodeAllocator* CastTreeHeadToAllocator(TreeHeadRef* head)
	{
		return (NodeAllocator*)head;
	}

	/// <summary>
	/// Passes the same address to FreeTreeNodes as both the node list and the allocator;
	/// ResetTreeSetBase and ResetErrorSet below do the same.
	/// </summary>
	internal static void ResetTreeHead(TreeHeadRef* head)
	{
		FreeTreeNodes((TreeNodeList*)head, (NodeAllocator*)head);
	}

	internal static void ResetTreeSetBase(TreeSetBase* set)
	{
		FreeTreeNodes((TreeNodeList*)set, (NodeAllocator*)set);
	}

	internal static void ResetErrorSet(TErrorList.TErrorSet* set)
	{
		FreeTreeNodes((TreeNodeList*)set, (NodeAllocator*)set);
	}

	internal static ArgBox* PassThroughArgBox(ArgBox* _Arg)
	{
		return _Arg;
	}

	internal static NodeAllocatorBase* PassThroughNodeAllocatorBase(NodeAllocatorBase* allocator)
	{
		return allocator;
	}

	internal static _Zero_then_variadic_args_t* PassThroughZeroTag(_Zero_then_variadic_args_t* _Arg)
	{
		return _Arg;
	}

	/// <summary>
	/// Works like AssignTreeHeadFromAllocator for lists: the head storage serves as the allocator,
	/// and BuyListHeadNode's result replaces the head's first eight bytes.
	/// </summary>
	internal static void AssignListHeadFromAllocator(ListHead* head)
	{
		*(NodeRef**)head = BuyListHeadNode((NodeAllocatorBase*)head);
	}

	internal static ArgBox* PassThroughArgBoxArg(ArgBox* _Arg)
	{
		return _Arg;
	}

	internal static _One_then_variadic_args_t* PassThroughOneTag(_One_then_variadic_args_t* _Arg)
	{
		return _Arg;
	}

	internal static NodeAllocatorBase* PassThroughNodeAllocatorArg(NodeAllocatorBase* _Arg)
	{
		return _Arg;
	}

	internal static ArgBox* CastArgHolderBaseToArgBox(ArgHolderBase* holder)
	{
		return (ArgBox*)holder;
	}

	internal static ArgBox* CastListHeadToArgBox(ListHead* head)
	{
		return (ArgBox*)head;
	}

	/// <summary>
	/// Returns box; head is not read.
	/// </summary>
	internal static ArgBox* InitListHeadArgBox(ListHead* head, ArgBox* box)
	{
		return box;
	}

	internal static NodeRef** PassThroughNodeRefPtr(NodeRef** _Arg)
	{
		return _Arg;
	}

	internal static void CopyNodeRefPointer(NodeRef** _Obj, NodeRef** source)
	{
		*(long*)_Obj = *(long*)source;
	}

	internal static NodeList* PassThroughNodeList(NodeList* _Val)
	{
		return _Val;
	}

	internal static NodeList* CastListHeadToNodeList(ListHead* head)
	{
		return (NodeList*)head;
	}

	/// <summary>
	/// 576460752303423487 × 32 = 18446744073709551584, the largest multiple of 32 that fits in a
	/// ulong. Larger counts go to ThrowBadArrayLength before the multiplication.
	/// </summary>
	internal static ulong ScaleCount32(ulong _Count)
	{
		if (_Count > 576460752303423487ul)
		{
			ThrowBadArrayLength();
		}
		return _Count * 32ul;
	}

	internal static NodeRef* AllocateNodes32(NodeAllocatorBase* allocator, ulong _Count)
	{
		if (_Count > 576460752303423487ul)
		{
			ThrowBadArrayLength();
		}
		ulong num = _Count * 32ul;
		void* result;
		if (num >= 4096ul)
		{
			result = AllocateAligned(num);
		}
		else if (num != 0ul)
		{
			result = @new(num);
		}
		else
		{
			result = null;
		}
		return (NodeRef*)result;
	}

	internal static void* ToVoidIntPointer(int* _It)
	{
		return _It;
	}

	/// <summary>
	/// Copies the int value into the node slot; allocator is unused.
	/// </summary>
	internal static void CopyInt(NodeAllocatorBase* allocator, int* _Ptr, int* value)
	{
		*_Ptr = *value;
	}

	internal static void* ToVoidNodeRefPointer(NodeRef** _It)
	{
		return _It;
	}

	internal static NodeRef** PassThroughNodeRefPtrValue(NodeRef** _Val)
	{
		return _Val;
	}

	internal static NodeRef** PassThroughNodeRefPtrArg(NodeRef** _Arg)
	{
		return _Arg;
	}

	internal static void CopyNodeRefPointerValue(NodeRef** _Obj, NodeRef** source)
	{
		*(long*)_Obj = *(long*)source;
	}

	/// <summary>
	/// Performs the same swap as ExchangeTreeNodePointer, but reads the new value through an
	/// untyped pointer.
	/// </summary>
	internal static NodeRef* ExchangeNodeRefPointer(NodeRef** _Val, void** _New_val)
	{
		long result = *(long*)_Val;
		*(long*)_Val = *(long*)_New_val;
		return (NodeRef*)result;
	}

	internal static int* PassThroughIntPointer(int* _Arg)
	{
		return _Arg;
	}

	/// <summary>
	/// Calls BuyListNode with the head storage as the allocator and, as the second argument, the
	/// node pointer held in the head's first eight bytes.
	/// </summary>
	internal static NodeRef* BuildNodeFromListHead(ListHead* head, int* value)
	{
		return BuyListNode((NodeAllocatorBase*)head, *(NodeRef**)head, value);
	}

	/// <summary>
	/// Returns exactly what BuildNodeFromListHead would; copyTag and tag do not affect the result.
	/// </summary>
	internal static NodeRef* BuildNodeFromListHeadCopy(ListHead* head, int* _Val, ListHead._Copy_tag copyTag, ea tag)
	{
		return BuyListNode((NodeAllocatorBase*)head, *(NodeRef**)head, _Val);
	}

	internal static void ReleaseNodeList(NodeList* list, NodeRef* _Ptr)
	{
	}

	internal static NodeAllocatorBase* PassThroughNodeAllocatorAlloc(NodeAllocatorBase* allocator, NodeAllocatorBase* _Al)
	{
		return allocator;
	}

	internal static NodeAllocatorBase* CastAllocBaseToNodeAllocator(AllocBase* allocator)
	{
		return (NodeAllocatorBase*)allocator;
	}

	internal static NodeAllocatorBase* CastListHeadToNodeAllocator(ListHead* head)
	{
		return (NodeAllocatorBase*)head;
	}

	internal static NodeList* PassThroughNodeListValue(NodeList* _Val)
	{
		return _Val;
	}

	internal static NodeList* CastListHeadToNodeListNode(ListHead* head)
	{
		return (NodeList*)head;
	}

	internal static void ReleaseIntNode(NodeAllocatorBase* allocator, int* _Ptr)
	{
	}

	internal static int* PassThroughIntValue(int* _Val)
	{
		return _Val;
	}

	/// <summary>
	/// Releases one 32-byte block, matching AllocateNodes32 for a single node; DeallocateNodes32Alt
	/// does the same.
	/// </summary>
	internal static void DeallocateNodes32(NodeAllocatorBase* _Al, NodeRef* _Ptr)
	{
		@delete((void*)_Ptr, 32ul);
	}

	internal static NodeRef* ExchangeNodeRefPointerNew(NodeRef** _Val, NodeRef** _New_val)
	{
		long result = *(long*)_Val;
		*(long*)_Val = *(long*)_New_val;
		return (NodeRef*)result;
	}

	internal static void ReleaseNodeRefPointer(NodeRef** _Obj)
	{
	}

	internal static void DeallocateNodes32Alt(NodeAllocatorBase* _Al, NodeRef* _Ptr)
	{
		@delete((void*)_Ptr, 32ul);
	}

	internal static NodeAllocatorBase* ConvertAllocBaseToNodeAllocator(AllocBase* allocator)
	{
		return (NodeAllocatorBase*)allocator;
	}

	internal static NodeAllocatorBase* ConvertListHeadToNodeAllocator(ListHead* head)
	{
		return (NodeAllocatorBase*)head;
	}

	/// <summary>
	/// Passes the head as both list and allocator to FreeListNodes; ResetNodeListBase does the same
	/// for a NativeBlock.
	/// </summary>
	internal static void ResetListHead(ListHead* head)
	{
		FreeListNodes((NodeList*)head, (NodeAllocatorBase*)head);
	}

	internal static void ResetNodeListBase(NativeBlock* block)
	{
		FreeListNodes((NodeList*)block, (NodeAllocatorBase*)block);
	}

	internal static TMilestone* LoadMilestonePointer(RawRecordAw* record)
	{
		return *(TMilestone**)record;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool MilestonePointersEqual(RawRecordAw* record, RawRecordAw* Right)
	{
		return *(long*)record == *(long*)Right;
	}

	/// <summary>
	/// Runs TidyMilestone first, then frees the 160 bytes only when bit 0 of flags is set; with
	/// flags 0 the storage stays allocated. The input address is returned either way and must not
	/// be used after a call that freed it.
	/// </summary>
	internal static void* DestroyMilestone(TMilestone* milestone, uint flags)
	{
		TidyMilestone(milestone);
		if ((flags & 1u) != 0u)
		{
			@delete((void*)milestone, 160ul);
		}
		return milestone;
	}

	internal static NodePointer* PassThroughEh(NodePointer* _Arg)
	{
		return _Arg;
	}

	internal static NodePointer* PassThroughEhAlloc(NodePointer* node, NodePointer* _Al)
	{
		return node;
	}

	/// <summary>
	/// Reads the shared static FlagValue; in this file SetFlag is its only writer.
	/// </summary>
	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool GetFlag()
	{
		return FlagValue;
	}

	internal static void SetFlag([MarshalAs(UnmanagedType.U1)] bool NewValue)
	{
		FlagValue = NewValue;
	}

	/// <summary>
	/// Views the engine as a TICE and passes CANCELED to SetEngineStatus with the boolean arguments
	/// true and false.
	/// </summary>
	internal static void SetEngineStatusSix(TCalcEngine* engine)
	{
		SetEngineStatus((TICE*)engine, TICE.TEngineStatus.CANCELED, true, false);
	}

	/// <summary>
	/// Same call as SetEngineStatusSix but with UNINITED.
	/// </summary>
	internal static void SetEngineStatusFive(TCalcEngine* engine)
	{
		SetEngineStatus((TICE*)engine, TICE.TEngineStatus.UNINITED, true, false);
	}

	/// <summary>
	/// Delegates to AssignInflationTableVec on both storages viewed as InflationTableVec and
	/// returns the destination.
	/// </summary>
	internal static TConfiguration.TInflationTableList* AssignInflationTableList(TConfiguration.TInflationTableList* list, TConfiguration.TInflationTableList* source)
	{
		AssignInflationTableVec((InflationTableVec*)list, (InflationTableVec*)source);
		return list;
	}

	internal static void DestroyInflationTableList(TConfiguration.TInflationTableList* list)
	{
		DestroyInflationTableVec((InflationTableVec*)list);
	}

	/// <summary>
	/// Passes the holder to FreeContainer as both the container base and the head;
	/// ClearProfileContainer does the same.
	/// </summary>
	internal static void ClearContainerHolder(NativePairHandle* holder)
	{
		FreeContainer((ContainerBase2*)holder, (ContainerHead*)holder);
	}

	internal static MilestoneIterator* ResetMilestoneIterator(MilestoneIterator* iterator)
	{
		*(long*)iterator = 0L;
		return iterator;
	}

	internal static ColumnRef* ResetColumnRef(ColumnRef* column)
	{
		*(long*)column = 0L;
		return column;
	}

	internal static void DestroyOrderedCaseList(TCaseManager.TOrderedCaseList* list)
	{
		DestroyCaseListHead((CaseListHead*)list);
	}

	/// <summary>
	/// Delegates to AssignCaseListHead with both lists viewed as CaseListHead and returns the
	/// destination.
	/// </summary>
	internal static TCaseManager.TOrderedCaseList* AssignOrderedCaseList(TCaseManager.TOrderedCaseList* list, TCaseManager.TOrderedCaseList* source)
	{
		AssignCaseListHead((CaseListHead*)list, (CaseListHead*)source);
		return list;
	}

	internal static CaseIterator* ResetCaseIterator(CaseIterator* iterator)
	{
		*(long*)iterator = 0L;
		return iterator;
	}

	internal static CaseRef* ResetCaseRef(CaseRef* caseRef)
	{
		*(long*)caseRef = 0L;
		return caseRef;
	}

	/// <summary>
	/// Destroys the case list head, then frees 16 bytes only when bit 0 of flags is set; otherwise
	/// it follows the same pattern as DestroyMilestone.
	/// </summary>
	internal static void* DeleteOrderedCaseList(TCaseManager.TOrderedCaseList* list, uint flags)
	{
		DestroyCaseListHead((CaseListHead*)list);
		if ((flags & 1u) != 0u)
		{
			@delete((void*)list, 16ul);
		}
		return list;
	}

	/// <summary>
	/// Returns the first four bytes of options as an int.
	/// </summary>
	internal static int GetCaivOptionsValue(TIceCaivOptions* options)
	{
		return *(int*)options;
	}

	internal static TCaseResults.iterator* InitCaseResultsIterator(TCaseResults* results, TCaseResults.iterator* iterator)
	{
		// Passes results on to ConstructResultsIterator.
		ConstructResultsIterator(iterator, results);
		return iterator;
	}

	internal static TCaseResults.iterator* ResetCaseResultsIterator(TCaseResults* results, TCaseResults.iterator* iterator)
	{
		// results is not passed on, so the iterator is built with the one-argument
		// ConstructResultsIterator.
		ConstructResultsIterator(iterator);
		return iterator;
	}

	/// <summary>
	/// Advances by 8 bytes, one pointer slot: an iterator at base+16 moves to base+24.
	/// </summary>
	internal static ItemIterator* AdvanceItemIterator(ItemIterator* iterator)
	{
		*(long*)iterator = *(long*)iterator + 8L;
		return iterator;
	}

	/// <summary>
	/// Returns the slot address, not the TItem; one more dereference is needed to reach the item.
	/// </summary>
	internal static TItem** GetItemPointer(ItemIterator* iterator)
	{
		return *(TItem***)iterator;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool ItemRefNotEquals(ItemRef* item, ItemRef* _Right)
	{
		return *(long*)item != *(long*)_Right;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool TaggedItemRefNotEquals(TaggedItemRef* item, TaggedItemRef* _Right)
	{
		return *(long*)item != *(long*)_Right;
	}

	/// <summary>
	/// Steps 56 bytes per element, so three advances leave the reference 168 bytes past where it
	/// began.
	/// </summary>
	internal static TaggedItemRef* AdvanceTaggedItemRef(TaggedItemRef* item)
	{
		*(long*)item = *(long*)item + 56L;
		return item;
	}

	internal static TTagManager.TTaggedItem* GetTaggedItemPointer(TaggedItemRef* item)
	{
		return *(TTagManager.TTaggedItem**)item;
	}

	/// <summary>
	/// Returns the address 16 bytes into the current node, viewed as a TCase pointer slot.
	/// </summary>
	internal static TCase** GetCasePointer(CaseIterator* iterator)
	{
		return (TCase**)(*(byte**)iterator + 16);
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool CaseRefNotEquals(CaseRef* caseRef, CaseRef* _Right)
	{
		return *(long*)caseRef != *(long*)_Right;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool CaseRefEquals(CaseRef* caseRef, CaseRef* _Right)
	{
		return *(long*)caseRef == *(long*)_Right;
	}

	internal static CaseIteratorBase* ResetCaseIteratorBase(CaseIteratorBase* iterator)
	{
		*(long*)iterator = 0L;
		return iterator;
	}

	/// <summary>
	/// These getters each read the record's first eight bytes as a pointer to the named type; the
	/// record's other bytes are not read.
	/// </summary>
	internal static TCaseManager* GetCaseManager(RawRecordAf* record)
	{
		return *(TCaseManager**)record;
	}

	internal static TItemManager* GetItemManager(RawRecordAr* record)
	{
		return *(TItemManager**)record;
	}

	internal static EQ_TOKEN.TTokenRefList* GetTokenRefList(RawRecordAa* record)
	{
		return *(EQ_TOKEN.TTokenRefList**)record;
	}

	internal static TCase* GetCase(RawRecordAe* record)
	{
		return *(TCase**)record;
	}

	internal static TCase* GetCaseValue(RawRecordAe* record)
	{
		return *(TCase**)record;
	}

	internal static TCase.TEntry* GetCaseEntry(RawRecordAd* record)
	{
		return *(TCase.TEntry**)record;
	}

	internal static TMSProfile* GetMSProfile(RawRecordAs* record)
	{
		return *(TMSProfile**)record;
	}

	internal static TMSProfile* GetMSProfileValue(RawRecordAs* record)
	{
		return *(TMSProfile**)record;
	}

	internal static TRiskCDFSpec* GetRiskCDFSpec(SheetRowRange* record)
	{
		return *(TRiskCDFSpec**)record;
	}

	internal static TConfiguration* GetConfiguration(RawRecordAk* record)
	{
		return *(TConfiguration**)record;
	}

	internal static TConfiguration* GetConfigurationValue(RawRecordAk* record)
	{
		return *(TConfiguration**)record;
	}

	internal static TConfiguration* GetConfigurationRef(RawRecordAk* record)
	{
		return *(TConfiguration**)record;
	}

	/// <summary>
	/// The handle's target must be an AceAction: another type makes the cast throw
	/// InvalidCastException, while a null target yields null.
	/// </summary>
	[SecuritySafeCritical]
	internal static WeldeMex.Aceit.AceEngine.AceAction GetAceAction(AceActionHandle* handle)
	{
		IntPtr intPtr = new IntPtr(*(long*)handle);
		GCHandle gCHandle = (GCHandle)intPtr;
		return (WeldeMex.Aceit.AceEngine.AceAction)gCHandle.Target;
	}

	internal static ItemIterator* CopyItemSourceToIterator(ItemIteratorSource* source, ItemIterator* iterator)
	{
		*(long*)iterator = *(long*)source;
		return iterator;
	}

	internal static TaggedItemIterator* CopyTaggedSourceToIterator(TaggedItemSource* source, TaggedItemIterator* iterator)
	{
		*(long*)iterator = *(long*)source;
		return iterator;
	}

	/// <summary>
	/// Advances by 160 bytes, the same size DestroyMilestone frees for one TMilestone.
	/// </summary>
	internal static MilestoneIterator* AdvanceMilestoneIterator(MilestoneIterator* iterator)
	{
		*(long*)iterator = *(long*)iterator + 160L;
		return iterator;
	}

	internal static TMilestone* GetMilestone(MilestoneIterator* iterator)
	{
		return *(TMilestone**)iterator;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool ProfileRefNotEquals(ProfileRef* profile, ProfileRef* _Right)
	{
		return *(long*)profile != *(long*)_Right;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool ProfileRefEquals(ProfileRef* profile, ProfileRef* _Right)
	{
		return *(long*)profile == *(long*)_Right;
	}

	internal static ProfileRef* ResetProfileRef(ProfileRef* profile)
	{
		*(long*)profile = 0L;
		return profile;
	}

	internal static void ClearProfileContainer(ProfileContainer* container)
	{
		FreeContainer((ContainerBase2*)container, (ContainerHead*)container);
	}

	internal static CaseIterator* CopyCaseListHeadToIterator(CaseListHead* head, CaseIterator* iterator)
	{
		*(long*)iterator = *(long*)head;
		return iterator;
	}

	internal static void ClearCaseListHead(CaseListHead* head)
	{
		DestroyCaseListHead(head);
	}

	/// <summary>
	/// Computes base + _Pos × 72 with no bounds check; _Pos 3 gives base + 216.
	/// GetInflationTableValue computes the same address.
	/// </summary>
	internal static TConfiguration.TInflationTable* GetInflationTable(InflationTableVec* tables, ulong _Pos)
	{
		return (TConfiguration.TInflationTable*)(*(byte**)tables + _Pos * 72ul);
	}

	internal static TConfiguration.TInflationTable* GetInflationTableValue(InflationTableVec* tables, ulong _Pos)
	{
		return (TConfiguration.TInflationTable*)(*(byte**)tables + _Pos * 72ul);
	}

	internal static void ClearInflationTableVec(InflationTableVec* tables)
	{
		DestroyInflationTableVec(tables);
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool ColumnRefNotEquals(ColumnRef* column, ColumnRef* _Right)
	{
		return *(long*)column != *(long*)_Right;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool ColumnRefEquals(ColumnRef* column, ColumnRef* _Right)
	{
		return *(long*)column == *(long*)_Right;
	}

	/// <summary>
	/// Clears through ClearColumnHead on the same storage and returns the column pointer.
	/// </summary>
	internal static ColumnRef* ClearColumnRef(ColumnRef* column)
	{
		ClearColumnHead((ColumnHeadBase*)column);
		return column;
	}

	/// <summary>
	/// Returns the address 28 bytes into the column's current node.
	/// </summary>
	internal static ColumnIteratorBase* GetColumnFieldPointer(ColumnRef* column)
	{
		return (ColumnIteratorBase*)(*(byte**)column + 28);
	}

	internal static ColumnHeadBase* ResetColumnHeadBase(ColumnHeadBase* head)
	{
		*(long*)head = 0L;
		return head;
	}

	internal static ColumnRef* CopyColumnSourceToRef(ColumnSource* source, ColumnRef* column)
	{
		*(long*)column = *(long*)source;
		return column;
	}

	/// <summary>
	/// Records item only; container is ignored.
	/// </summary>
	internal static ItemIterator* InitItemIterator(ItemIterator* iterator, TItem** item, _Container_base0* container)
	{
		*(TItem***)iterator = item;
		return iterator;
	}

	internal static TaggedItemIterator* InitTaggedItemIterator(TaggedItemIterator* iterator, TTagManager.TTaggedItem* item, _Container_base0* container)
	{
		*(TTagManager.TTaggedItem**)iterator = item;
		return iterator;
	}

	/// <summary>
	/// Stores source as the position; allocator is ignored, as in InitCaseRef.
	/// </summary>
	internal static CaseIterator* InitCaseIterator(CaseIterator* iterator, CaseSource* source, CaseAllocator* allocator)
	{
		*(CaseSource**)iterator = source;
		return iterator;
	}

	internal static CaseRef* InitCaseRef(CaseRef* caseRef, CaseSource* source, CaseAllocator* allocator)
	{
		*(CaseSource**)caseRef = source;
		return caseRef;
	}

	internal static ColumnIteratorBase* PassThroughColumnIteratorBase(ColumnIteratorBase* _Val)
	{
		return _Val;
	}

	/// <summary>
	/// When the holder's first eight bytes are null, nothing happens; otherwise the vector they
	/// point to is torn down. The holder itself is not zeroed.
	/// </summary>
	internal static void ReleaseBufferHolder(BufferHolder* holder)
	{
		InflationTableVec* buffer = *(InflationTableVec**)holder;
		if (buffer != null)
		{
			DestroyInflationTableVec(buffer);
		}
	}

	/// <summary>
	/// Like the Equals helpers that follow, compares only the first eight bytes, which tests
	/// whether both refer to the same object, not whether contents match.
	/// </summary>
	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool FlagRefEquals(CellStyleRef* record, CellStyleRef* Right)
	{
		return *(long*)record == *(long*)Right;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool SettingRefEquals(PrintArea* record, PrintArea* Right)
	{
		return *(long*)record == *(long*)Right;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool ValueRefDEquals(GridPoint* record, GridPoint* Right)
	{
		return *(long*)record == *(long*)Right;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool ValueRefFEquals(SheetCellRange* record, SheetCellRange* Right)
	{
		return *(long*)record == *(long*)Right;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool ValueRefIEquals(ViewportRect* record, ViewportRect* Right)
	{
		return *(long*)record == *(long*)Right;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool ValueRefJEquals(RawRecordAq* record, RawRecordAq* Right)
	{
		return *(long*)record == *(long*)Right;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool ValueRefKEquals(RawRecordAh* record, RawRecordAh* Right)
	{
		return *(long*)record == *(long*)Right;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool ColumnManagerRefEquals(RawRecordAi* record, RawRecordAi* Right)
	{
		return *(long*)record == *(long*)Right;
	}

	internal static TColumnManager* GetColumnManager(RawRecordAi* record)
	{
		return *(TColumnManager**)record;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool SectionArrayRefEquals(FormulaRef* record, FormulaRef* Right)
	{
		return *(long*)record == *(long*)Right;
	}

	internal static TSectionArray* GetSectionArray(FormulaRef* record)
	{
		return *(TSectionArray**)record;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool MSProfileListRefEquals(RawRecordAt* record, RawRecordAt* Right)
	{
		return *(long*)record == *(long*)Right;
	}

	/// <summary>
	/// Reads the record's first eight bytes as a TMSProfileList pointer, the value
	/// MSProfileListRefEquals compares.
	/// </summary>
	internal static TMSProfileList* GetMSProfileList(RawRecordAt* record)
	{
		return *(TMSProfileList**)record;
	}
}
