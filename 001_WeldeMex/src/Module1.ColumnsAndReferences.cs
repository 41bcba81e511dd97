/*
 * Supports native containers of choice items, columns, list nodes, references and elements, which
 * are stored as raw memory. Each iterator is one pointer-sized word holding an element address.
 * Iterators compare by that address and advance by a fixed stride: 16 bytes for choice items and
 * columns, 32 for elements and 48 for references. The allocation helpers turn a count into a byte
 * size, stop counts whose size would overflow, use AllocateAligned for 4096 bytes or more and
 * `@new` below that. Record readers return the pointer stored in the first eight bytes of a
 * record, and the risk predicates treat UndefinedValue as "not set".
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using std;

internal partial class Module1
{
	/// <summary>
	/// Allocates nothing and returns `_Where` unchanged, so the caller builds the object in memory
	/// it already owns. `size` is ignored, and the tag type only picks this overload over the other
	/// PlacementNew variants.
	/// </summary>
	internal unsafe static void* PlacementNew(ulong size, void* _Where, PlacementTagScopeA.__clr_placement_new_t tag)
	{
		return _Where;
	}

	/// <summary>
	/// Forwards to the C runtime `_time64`, which returns the current time in seconds and also
	/// writes it to `*_Time` when that pointer is not null.
	/// </summary>
	internal unsafe static long GetSystemTimeA(long* _Time)
	{
		return _time64(_Time);
	}

	/// <summary>
	/// The vector's first word holds the address of its first element, and elements lie 32 bytes
	/// apart, so `_Pos` 3 gives that address plus 96. `_Pos` is not checked against the vector's
	/// size.
	/// </summary>
	internal unsafe static NodeHeadPointer* ElementAt(NativeVector* vector, ulong _Pos)
	{
		return (NodeHeadPointer*)(*(long*)vector + (long)(_Pos * 32UL));
	}

	internal unsafe static long GetSystemTimeB(long* _Time)
	{
		return _time64(_Time);
	}

	internal unsafe static NodeHeadPointer* UnwrapElement(NodeHeadPointer* _Ptr)
	{
		return _Ptr;
	}

	/// <summary>
	/// Reinterprets the same address without converting anything, so it relies on the data block
	/// starting with the base layout.
	/// </summary>
	internal unsafe static ElementVectorBase* AsNodeBase(ElementVectorData* data)
	{
		return (ElementVectorBase*)data;
	}

	internal unsafe static ElementVectorBase* AsNodeBaseB(NativeVector* vector)
	{
		return (ElementVectorBase*)vector;
	}

	/// <summary>
	/// Releases the element storage by passing the vector itself to FreeElements.
	/// </summary>
	internal unsafe static void ClearSequence(NativeVector* vector)
	{
		FreeElements(vector);
	}

	/// <summary>
	/// Dereferences the record's first word as a TCaseManager pointer and returns it without a null
	/// check.
	/// </summary>
	internal unsafe static TCaseManager* ReadCaseManager(RawRecordAf* record)
	{
		return *(TCaseManager**)record;
	}

	/// <summary>
	/// Inserts the value at the node pointer held in the list's first word and lets InsertIntValue
	/// do the linking.
	/// </summary>
	internal unsafe static void AssignIntValue(IntList* list, int* _Val)
	{
		InsertIntValue(list, *(IntListNode**)list, _Val);
	}

	internal unsafe static void ReleaseIterator(IteratorProxy* proxy)
	{
		ReleaseIteratorProxy((IteratorProxyBase*)proxy);
	}

	/// <summary>
	/// Returns a fixed constant and never reads `list`, so the limit is the same for every list.
	/// </summary>
	internal unsafe static ulong MaxElementCount(IntList* list)
	{
		return 768614336404564650UL;
	}

	/// <summary>
	/// Gives the same constant as MaxElementCount, taken from the allocator instead of the list.
	/// </summary>
	internal unsafe static ulong MaxElementCountB(IntListAllocator* allocator)
	{
		return 768614336404564650UL;
	}

	internal unsafe static void CopyIntValue(IntListAllocator* allocator, int* _Ptr, int* value)
	{
		*_Ptr = *value;
	}

	internal unsafe static IntListAllocator* AsHeadBase(IntListValue* value)
	{
		return (IntListAllocator*)value;
	}

	internal unsafe static IntListAllocator* AsHeadBaseB(IntList* list)
	{
		return (IntListAllocator*)list;
	}

	internal unsafe static IntListNode** AddressOfHandle(IntListNode** _Arg)
	{
		return _Arg;
	}

	/// <summary>
	/// Copies the pointer stored in `value` into `_Obj`. `value` itself keeps its pointer, unlike
	/// the Exchange helpers below.
	/// </summary>
	internal unsafe static void AssignHandle(IntListNode** _Obj, IntListNode** value)
	{
		*_Obj = *value;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool IsSameCase(TCase* lhs, TCase* rhs)
	{
		return _stricmp(GetCaseName(lhs), GetCaseName(rhs)) == 0;
	}

	internal unsafe static TCaseResults* ReadResults(RawRecordAg* record)
	{
		return *(TCaseResults**)record;
	}

	internal unsafe static long GetSystemTimeC(long* _Time)
	{
		return _time64(_Time);
	}

	internal unsafe static long GetSystemTimeD(long* _Time)
	{
		return _time64(_Time);
	}

	/// <summary>
	/// Moves the iterator forward one 16-byte choice item in place and returns the same iterator so
	/// calls can be chained. A start address of 1000 becomes 1016.
	/// </summary>
	internal unsafe static ChoiceItemIterator* AdvanceIteratorBy16(ChoiceItemIterator* iterator)
	{
		*(long*)iterator += 16L;
		return iterator;
	}

	/// <summary>
	/// Returns the item address the iterator holds. It does not dereference the item.
	/// </summary>
	internal unsafe static TChoiceItem* ReadChoiceItem(ChoiceItemIterator* iterator)
	{
		return *(TChoiceItem**)iterator;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool IsNotEqualIterator(ChoiceItemConstIterator* left, ChoiceItemConstIterator* _Right)
	{
		// Compares only the stored addresses, so two iterators are equal exactly when they point
		// at the same slot.
		return !(*(long*)left == *(long*)_Right);
	}

	internal unsafe static ChoiceItemIterator* CopyIteratorTo(ChoiceItemVector* vector, ChoiceItemIterator* result)
	{
		*(long*)result = *(long*)vector;
		return result;
	}

	internal unsafe static void DestroyRange(ChoiceItemVector* vector)
	{
		// Frees the choice-item storage through FreeChoiceItems.
		FreeChoiceItems(vector);
	}

	internal unsafe static TColumn* ReadColumn(RawRecordAh* record)
	{
		return *(TColumn**)record;
	}

	internal unsafe static ChoiceItemIterator* SetIteratorTarget(ChoiceItemIterator* iterator, TChoiceItem* item, _Container_base0* container)
	{
		*(TChoiceItem**)iterator = item;
		return iterator;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool IsEqualIterator(ChoiceItemConstIterator* left, ChoiceItemConstIterator* _Right)
	{
		return *(long*)left == *(long*)_Right;
	}

	internal unsafe static ChoiceItemConstIterator* AdvanceIterator16(ChoiceItemConstIterator* iterator)
	{
		*(long*)iterator += 16L;
		return iterator;
	}

	internal unsafe static ChoiceItemConstIterator* InitIterator(ChoiceItemConstIterator* iterator, TChoiceItem* _Parg, _Container_base0* _Pvector)
	{
		*(TChoiceItem**)iterator = _Parg;
		return iterator;
	}

	/// <summary>
	/// The body is empty, so calling this checks nothing about the pair.
	/// </summary>
	internal unsafe static void ValidateIteratorPair(ChoiceItemConstIterator* left, ChoiceItemConstIterator* _Right)
	{
	}

	internal unsafe static ChoiceItemAllocator* AsColumnIteratorBase(ChoiceItemVector* vector)
	{
		return (ChoiceItemAllocator*)vector;
	}

	internal unsafe static void ValidateRange(ChoiceItemVector* vector, TChoiceItem* _First, TChoiceItem* _Last)
	{
	}

	internal unsafe static ChoiceItemAllocator* AsItemBase(ChoiceItemVectorData* data)
	{
		return (ChoiceItemAllocator*)data;
	}

	internal unsafe static ChoiceItemValue* NormalizeValue(ChoiceItemValue* _Val)
	{
		return _Val;
	}

	internal unsafe static void CheckRangeBounds(TChoiceItem* _First, TChoiceItem* _Last, ChoiceItemAllocator* _Al)
	{
	}

	internal unsafe static ChoiceItemAllocator* ReturnAllocator(ChoiceItemAllocator* allocator)
	{
		return allocator;
	}

	internal unsafe static TColumn.TContent AddContent(TColumn.TContent* lhs, TColumn.TContent* rhs)
	{
		// Adds the underlying ints of both enum values and casts the sum back, so 1 plus 2 gives 3
		// even when 3 has no name in TContent. In C#'s default unchecked context, overflow wraps.
		return (TColumn.TContent)(*(int*)lhs + *(int*)rhs);
	}

	internal unsafe static sbyte* ReadItemName(TChoiceItem* item)
	{
		// The first field of a choice item is read as a pointer to its name string.
		return *(sbyte**)item;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool IsNotEqualColumnIterator(ColumnConstIterator* left, ColumnConstIterator* _Right)
	{
		// Same address comparison as for choice items, applied to column iterators.
		return !(*(long*)left == *(long*)_Right);
	}

	internal unsafe static TColumnManager.DeprecatedColumn* ReadDeprecatedColumn(ColumnConstIterator* iterator)
	{
		return *(TColumnManager.DeprecatedColumn**)iterator;
	}

	internal unsafe static ColumnIterator* CopyRawIterator(ColumnVector* vector, ColumnIterator* result)
	{
		*(long*)result = *(long*)vector;
		return result;
	}

	internal unsafe static void DestroyRawRange(ColumnVector* vector)
	{
		FreeColumns(vector);
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool IsNotEqualWaIterator(NodeConstIterator* left, NodeConstIterator* _Right)
	{
		return !(*(long*)left == *(long*)_Right);
	}

	internal unsafe static ColumnIteratorBase* OffsetWaEnd(NodeConstIterator* iterator)
	{
		// Adds 16 bytes to the node address held by the iterator and returns the result as a
		// ColumnIteratorBase pointer. The node itself is not read.
		return (ColumnIteratorBase*)(*(long*)iterator + 16L);
	}

	internal unsafe static TColumn* ReadColumnB(RawRecordAh* record)
	{
		return *(TColumn**)record;
	}

	internal unsafe static TColumnManager* ReadColumnManager(RawRecordAi* record)
	{
		return *(TColumnManager**)record;
	}

	internal unsafe static NodeConstIterator* CopyNodeIterator(NodeList* list, NodeConstIterator* result)
	{
		*(long*)result = *(long*)list;
		return result;
	}

	internal unsafe static ColumnIterator* SetColumnIterator(ColumnIterator* iterator, TColumnManager.DeprecatedColumn* column, _Container_base0* container)
	{
		*(TColumnManager.DeprecatedColumn**)iterator = column;
		return iterator;
	}

	internal unsafe static NodeConstIterator* SetNodeIterator(NodeConstIterator* iterator, ListNode* node, NodeListData* list)
	{
		*(ListNode**)iterator = node;
		return iterator;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool IsEqualColumnIterator(ColumnConstIterator* left, ColumnConstIterator* _Right)
	{
		return *(long*)left == *(long*)_Right;
	}

	internal unsafe static ColumnConstIterator* AdvanceColumnIterator(ColumnConstIterator* iterator)
	{
		*(long*)iterator += 16L;
		return iterator;
	}

	internal unsafe static ColumnConstIterator* InitColumnIterator(ColumnConstIterator* iterator, TColumnManager.DeprecatedColumn* _Parg, _Container_base0* _Pvector)
	{
		*(TColumnManager.DeprecatedColumn**)iterator = _Parg;
		return iterator;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool IsEqualWaIteratorB(NodeConstIterator* left, NodeConstIterator* _Right)
	{
		return *(long*)left == *(long*)_Right;
	}

	internal unsafe static void ValidateColumnPair(ColumnConstIterator* left, ColumnConstIterator* _Right)
	{
	}

	internal unsafe static ColumnAllocator* AsRawBase(ColumnVector* vector)
	{
		return (ColumnAllocator*)vector;
	}

	internal unsafe static void ValidateColumnRange(ColumnVector* vector, TColumnManager.DeprecatedColumn* _First, TColumnManager.DeprecatedColumn* _Last)
	{
	}

	internal unsafe static ColumnAllocator* AsRawBaseB(ColumnVectorData* data)
	{
		return (ColumnAllocator*)data;
	}

	internal unsafe static ColumnValue* NormalizeWd(ColumnValue* _Val)
	{
		return _Val;
	}

	internal unsafe static NodeListData* NormalizeRy(NodeListData* _Val)
	{
		return _Val;
	}

	internal unsafe static void CheckColumnBounds(TColumnManager.DeprecatedColumn* _First, TColumnManager.DeprecatedColumn* _Last, ColumnAllocator* _Al)
	{
	}

	internal unsafe static NodeAllocator* ReturnRxArg(NodeAllocator* _Arg)
	{
		return _Arg;
	}

	internal unsafe static NodeAllocator* ReturnRxAlloc(NodeAllocator* allocator, NodeAllocator* _Al)
	{
		return allocator;
	}

	internal unsafe static NodeAllocator* AsRxBase(NodeAllocatorSource* source)
	{
		return (NodeAllocator*)source;
	}

	internal unsafe static NodeAllocator* AsRxBaseB(NodeList* list)
	{
		return (NodeAllocator*)list;
	}

	internal unsafe static ListNode** AddressOfNode(ListNode** _Arg)
	{
		return _Arg;
	}

	internal unsafe static void AssignNodePtr(ListNode** _Obj, ListNode** value)
	{
		*_Obj = *value;
	}

	/// <summary>
	/// Returns the old pointer in `*_Val` and then stores `*_New_val` there. The source pointer is
	/// left unchanged.
	/// </summary>
	internal unsafe static ListNode* ExchangeNodePtr(ListNode** _Val, ListNode** _New_val)
	{
		ListNode* result = *_Val;
		*_Val = *_New_val;
		return result;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool IsEqualDe(NodeIterator* left, NodeIterator* _Right)
	{
		return *(long*)left == *(long*)_Right;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool IsNotEqualDe(NodeIterator* left, NodeIterator* _Right)
	{
		return !(*(long*)left == *(long*)_Right);
	}

	internal unsafe static void* ToVoidPtr(ColumnIteratorBase* _It)
	{
		return (void*)_It;
	}

	internal unsafe static ColumnIteratorBase* ReturnMr(ColumnIteratorBase* _Arg)
	{
		return _Arg;
	}

	internal unsafe static ColumnIteratorBase* OffsetDeEnd(NodeIterator* iterator)
	{
		return (ColumnIteratorBase*)(*(long*)iterator + 16L);
	}

	internal unsafe static ListNode* ExchangeNodePtrB(ListNode** _Val, ListNode** _New_val)
	{
		ListNode* result = *_Val;
		*_Val = *_New_val;
		return result;
	}

	/// <summary>
	/// Same exchange as for node pointers, for an unsigned 64-bit value: `*_Val` 5 with new value 9
	/// returns 5 and leaves 9.
	/// </summary>
	internal unsafe static ulong ExchangeUlong(ulong* _Val, ulong* _New_val)
	{
		ulong result = *_Val;
		*_Val = *_New_val;
		return result;
	}

	internal unsafe static ListNode** AddressOfNodeB(ListNode** _Arg)
	{
		return _Arg;
	}

	internal unsafe static void AssignNodePtrB(ListNode** _Obj, ListNode** value)
	{
		*_Obj = *value;
	}

	/// <summary>
	/// `_New_val` is typed `void**`, but the word it points to is read as a ListNode pointer before
	/// it is stored.
	/// </summary>
	internal unsafe static ListNode* ExchangeNodePtrC(ListNode** _Val, void** _New_val)
	{
		ListNode* result = *_Val;
		*_Val = *(ListNode**)_New_val;
		return result;
	}

	internal unsafe static NodeIterator* CopyDeIterator(NodeList* list, NodeIterator* result)
	{
		*(long*)result = *(long*)list;
		return result;
	}

	internal unsafe static NodeIterator* SetDeNode(NodeIterator* iterator, ListNode* _Pnode, NodeListData* _Plist)
	{
		*(ListNode**)iterator = _Pnode;
		return iterator;
	}

	internal unsafe static long GetSystemTimeE(long* _Time)
	{
		return _time64(_Time);
	}

	internal unsafe static TConfigFunctionList.TConfigFunction* ElementAtConfig(ConfigFunctionVector* vector, ulong _Pos)
	{
		// Configuration functions are 4 bytes apart, so `_Pos` 5 gives the first element's address
		// plus 20. No bounds check is made.
		return (TConfigFunctionList.TConfigFunction*)(*(long*)vector + (long)(_Pos * 4UL));
	}

	internal unsafe static void DestroyConfigList(ConfigFunctionVector* vector)
	{
		FreeConfigFunctions(vector);
	}

	internal unsafe static ConfigFunctionAllocator* AsConfigHead(ConfigFunctionVector* vector)
	{
		return (ConfigFunctionAllocator*)vector;
	}

	internal unsafe static void ValidateConfigRange(ConfigFunctionVector* vector, TConfigFunctionList.TConfigFunction* _First, TConfigFunctionList.TConfigFunction* _Last)
	{
	}

	internal unsafe static ConfigFunctionAllocator* AsConfigHeadB(ConfigFunctionVectorData* data)
	{
		return (ConfigFunctionAllocator*)data;
	}

	internal unsafe static void CheckConfigBounds(TConfigFunctionList.TConfigFunction* _First, TConfigFunctionList.TConfigFunction* _Last, ConfigFunctionAllocator* _Al)
	{
	}

	internal unsafe static void* DisposeRiskGroup(TRiskGroup* riskGroup, uint flags)
	{
		// Always runs DestroyRiskGroup first. The 320-byte block is freed only when bit 0 of
		// `flags` is set, so flags 1 destroys and frees and flags 0 only destroys. The same
		// address is returned either way, and after a free it no longer refers to live memory.
		DestroyRiskGroup(riskGroup);
		if ((flags & 1U) != 0U)
		{
			delete((void*)riskGroup, 320UL);
		}
		return (void*)riskGroup;
	}

	internal unsafe static TRiskGroup* ReadRiskGroup(ChartAnchor* anchor)
	{
		return *(TRiskGroup**)anchor;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool IsEqualRiskGroup(ChartAnchor* left, ChartAnchor* Right)
	{
		// Compares the first words of the two anchors, which are the risk-group pointers that
		// ReadRiskGroup returns.
		return *(long*)left == *(long*)Right;
	}

	internal static double SquareRootOf(int _Left)
	{
		// The int is widened to double first. Math.Sqrt returns NaN for a negative input, for
		// example -4.
		return Math.Sqrt((double)_Left);
	}

	internal static double RaisePower(double _Left, int _Right)
	{
		// The exponent is converted to double, so RaisePower(2.0, -1) gives 0.5 and
		// RaisePower(3.0, 2) gives 9.0.
		return Math.Pow(_Left, (double)_Right);
	}

	/// <summary>
	/// Matches the placement PlacementNew with the same tag. It releases nothing because that
	/// overload never allocated.
	/// </summary>
	internal unsafe static void delete(void* pointer, void* place, PlacementTagScopeB.__clr_placement_new_t tag)
	{
	}

	internal unsafe static void* PlacementNew(ulong size, void* _Where, PlacementTagScopeB.__clr_placement_new_t tag)
	{
		return _Where;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool HasNsnValue(TRiskSpecification* specification)
	{
		// The value counts as present whenever it differs from the UndefinedValue sentinel.
		return GetNsnValue(specification) != UndefinedValue;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool HasNsoValue(TRiskSpecification* specification)
	{
		return GetNsoValue(specification) != UndefinedValue;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool HasPresetKindA(TRiskSpecification* specification)
	{
		// True only when the Preset parameter equals KindA. Any other preset, including an unset
		// one, gives false.
		return GetPreset(specification, TRiskParameter.TKindOf.Preset) == TRiskParameter.TPreset.KindA;
	}

	internal unsafe static double GetRiskValueOrZero(TRiskSpecification* specification)
	{
		// Reads the value of the Preset parameter kind.
		double num = GetRiskValue(specification, TRiskParameter.TKindOf.Preset);
		// The undefined sentinel is mapped to 0.0, so a caller cannot tell a missing value from a
		// real zero.
		if (num == UndefinedValue)
		{
			return 0.0;
		}
		return num;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool HasNsqValue(TRiskSpecification* specification)
	{
		return GetNsqValue(specification) != UndefinedValue;
	}

	internal unsafe static long GetSystemTimeF(long* _Time)
	{
		return _time64(_Time);
	}

	internal unsafe static TDocumentManager* ReadDocumentManager(RawRecordAl* record)
	{
		return *(TDocumentManager**)record;
	}

	internal unsafe static ItemAllocator* AsWpBase(ItemList* list)
	{
		return (ItemAllocator*)list;
	}

	internal unsafe static ItemAllocator* ReturnWpAlloc(ItemAllocator* allocator, ItemAllocator* _Al)
	{
		return allocator;
	}

	internal unsafe static ItemAllocator* AsWpBaseB(ItemAllocatorSource* source)
	{
		return (ItemAllocator*)source;
	}

	internal unsafe static void ResetNodeLink(ProfileContainer* container)
	{
		*(long*)container = (long)CreateHeadNode((ContainerHead*)container);
	}

	internal unsafe static ProfileAllocator* ReturnWsArg(ProfileContainer* container, ProfileAllocator* result)
	{
		return result;
	}

	internal unsafe static NativePairHandle* ReturnKe(NativePairHandle* _Arg)
	{
		return _Arg;
	}

	internal unsafe static ContainerHead* ReturnNo(ContainerHead* _Arg)
	{
		return _Arg;
	}

	/// <summary>
	/// Swaps the two node pointers through a temporary, so afterwards each slot holds the other's
	/// former value.
	/// </summary>
	internal unsafe static void SwapNuPtrs(ProfileNode** _Left, ProfileNode** _Right)
	{
		ProfileNode* ptr = *_Left;
		*_Left = *_Right;
		*_Right = ptr;
	}

	/// <summary>
	/// Returns `result` as given and does not use `list`.
	/// </summary>
	internal unsafe static ItemValueHolder* ReturnWvAlloc(ItemList* list, ItemValueHolder* result)
	{
		return result;
	}

	internal unsafe static ItemValueHolder* AsWvBase(ItemList* list)
	{
		return (ItemValueHolder*)list;
	}

	internal unsafe static ItemValueHolder* AsWvBaseB(ItemValueSource* source)
	{
		return (ItemValueHolder*)source;
	}

	internal unsafe static void SwapNuPtrsB(ProfileNode** _Left, ProfileNode** _Right)
	{
		ProfileNode* ptr = *_Left;
		*_Left = *_Right;
		*_Right = ptr;
	}

	internal unsafe static ItemAllocator* ReturnWp(ItemAllocator* _Arg)
	{
		return _Arg;
	}

	internal unsafe static ProfileAllocator* ReturnWs(ProfileAllocator* _Arg)
	{
		return _Arg;
	}

	internal unsafe static ContainerHead* ReturnNoB(ContainerHead* _Arg)
	{
		return _Arg;
	}

	internal unsafe static void AssignNuPtr(ProfileNode** _Obj, ProfileNode** value)
	{
		*_Obj = *value;
	}

	internal unsafe static ProfileNode** AddressOfNu(ProfileNode** _Arg)
	{
		return _Arg;
	}

	internal unsafe static ItemValueHolder* ReturnWv(ItemValueHolder* _Arg)
	{
		return _Arg;
	}

	internal unsafe static ProfileNode** AddressOfNuB(ProfileNode** _Arg)
	{
		return _Arg;
	}

	internal unsafe static ListItemNode* CreateWxFromCopy(ItemList* list, ListItemValue* _Val, ItemList._Copy_tag copyTag, CopyMarker marker)
	{
		// `copyTag` and `marker` only choose this overload. The node is built with the list's
		// allocator, and the pointer in the list's first word is passed as the link argument.
		return CreateListItem((ItemAllocator*)list, *(ListItemNode**)list, _Val);
	}

	/// <summary>
	/// The body is empty, so the node at `_Ptr` is neither destroyed nor freed here.
	/// </summary>
	internal unsafe static void DestroyWxAt(ItemListData* list, ListItemNode* _Ptr)
	{
	}

	internal unsafe static ListItemNode* CreateWxAt(ItemList* list, ListItemValue* value)
	{
		return CreateListItem((ItemAllocator*)list, *(ListItemNode**)list, value);
	}

	internal unsafe static ListItemValue* ReturnWy(ListItemValue* _Arg)
	{
		return _Arg;
	}

	internal unsafe static void ConstructWyRange(ItemAllocator* allocator, ListItemValue* _Ptr, ListItemValue* value)
	{
		// Builds the item in place at `_Ptr` from `value` through ConstructListItem and ignores
		// the allocator.
		ConstructListItem(_Ptr, value);
	}

	internal unsafe static void AssignWxPtr(ListItemNode** _Obj, ListItemNode** value)
	{
		*_Obj = *value;
	}

	/// <summary>
	/// Reads the new value through `void**` as a ListItemNode pointer, stores it and returns the
	/// previous one.
	/// </summary>
	internal unsafe static ListItemNode* ExchangeWxPtr(ListItemNode** _Val, void** _New_val)
	{
		ListItemNode* result = *_Val;
		*_Val = *(ListItemNode**)_New_val;
		return result;
	}

	internal unsafe static void ReleaseXbBuffer(ReferenceBufferHolder* holder)
	{
		// The holder's first word is used as the buffer address, and zero means no buffer.
		ulong num = *(ulong*)holder;
		// When the word is zero, nothing is held and FreeReferences is skipped. The holder is not
		// cleared after freeing.
		if (num != 0UL)
		{
			FreeReferences(num);
		}
	}

	internal unsafe static ReferenceAllocator* AsXcBase(ReferenceVector* vector)
	{
		return (ReferenceAllocator*)vector;
	}

	internal unsafe static ReferenceAllocator* ReturnXcAlloc(ReferenceAllocator* allocator, ReferenceAllocator* _Al)
	{
		return allocator;
	}

	internal unsafe static ReferenceAllocator* AsXcBaseB(ReferenceAllocatorSource* source)
	{
		return (ReferenceAllocator*)source;
	}

	/// <summary>
	/// Turns a count of 48-byte references into raw storage and does not construct any elements.
	/// </summary>
	internal unsafe static TReference* AllocateReferences(ReferenceAllocator* allocator, ulong _Count)
	{
		// The bound times 48 still fits in a ulong, so the multiplication below cannot wrap. A
		// larger count raises the length error.
		if (_Count > 384307168202282325UL)
		{
			ThrowLengthError();
		}
		ulong num = _Count * 48UL;
		void* ptr;
		// For example, 100 references need 4800 bytes and take the aligned path, 10 need 480 and
		// use `@new`, and 0 returns null without allocating.
		if (num >= 4096UL)
		{
			ptr = AllocateAligned(num);
		}
		else if (num != 0UL)
		{
			ptr = @new(num);
		}
		else
		{
			ptr = null;
		}
		return (TReference*)ptr;
	}

	internal unsafe static void* ToVoidPtrWy(ListItemValue* _It)
	{
		return _It;
	}

	internal unsafe static ListItemNode** ReturnWxPtrArg(ListItemNode** _Arg)
	{
		return _Arg;
	}

	internal unsafe static TReference* CopyReferenceRange(ReferenceVector* vector, TReference* _First, TReference* _Last, TReference* _Dest)
	{
		// Reinterprets the vector as its allocator and returns whatever CopyReferences returns for
		// the range [`_First`, `_Last`) copied to `_Dest`.
		return CopyReferences(_First, _Last, _Dest, (ReferenceAllocator*)vector);
	}

	internal static ulong ReferenceBytesFor(ulong _Count)
	{
		// Uses the same overflow bound as AllocateReferences, so size checks and allocation agree.
		// 3 references give 144 bytes.
		if (_Count > 384307168202282325UL)
		{
			ThrowLengthError();
		}
		return _Count * 48UL;
	}

	internal unsafe static ReferenceAllocator* ReturnXc(ReferenceAllocator* _Arg)
	{
		return _Arg;
	}

	internal unsafe static TReference* ReadReferenceAt(TReference** _It)
	{
		return *_It;
	}

	internal unsafe static TReference* ReturnReference(TReference* _Arg)
	{
		return _Arg;
	}

	internal unsafe static void ConstructReferenceAt(ReferenceAllocator* allocator, TReference* _Ptr, TReference* value)
	{
		// Builds a TReference at `_Ptr` from `value`. The allocator argument is not used.
		ConstructReference(_Ptr, value);
	}

	internal unsafe static void* ToVoidPtrRef(TReference* _It)
	{
		return _It;
	}

	internal unsafe static ProfileNode** ReturnNuPtr(ProfileNode** _Val)
	{
		return _Val;
	}

	internal unsafe static void* ToVoidPtrNu(ProfileNode** _It)
	{
		return (void*)_It;
	}

	/// <summary>
	/// List items take 88 bytes each, so a count of 2 gives 176. The bound keeps the product within
	/// a ulong.
	/// </summary>
	internal static ulong ItemBytesFor(ulong _Count)
	{
		if (_Count > 209622091746699450UL)
		{
			ThrowLengthError();
		}
		return _Count * 88UL;
	}

	internal unsafe static ListItemNode* AllocateWxItems(ItemAllocator* allocator, ulong _Count)
	{
		// This overflow bound matches ItemBytesFor, so both agree on which counts are too large.
		if (_Count > 209622091746699450UL)
		{
			ThrowLengthError();
		}
		ulong num = _Count * 88UL;
		void* ptr;
		// 47 items make 4136 bytes and take the aligned path, 46 make 4048 and use `@new`, and 0
		// gives null.
		if (num >= 4096UL)
		{
			ptr = AllocateAligned(num);
		}
		else if (num != 0UL)
		{
			ptr = @new(num);
		}
		else
		{
			ptr = null;
		}
		return (ListItemNode*)ptr;
	}

	internal unsafe static void* ToVoidPtrWx(ListItemNode** _It)
	{
		return (void*)_It;
	}

	internal unsafe static ListItemNode** ReturnWxPtr(ListItemNode** _Val)
	{
		return _Val;
	}

	internal unsafe static ListItemNode** ReturnWxPtrB(ListItemNode** _Arg)
	{
		return _Arg;
	}

	internal unsafe static void AssignWxPtrB(ListItemNode** _Obj, ListItemNode** value)
	{
		*_Obj = *value;
	}

	/// <summary>
	/// Profile nodes are 72 bytes each, and the bound keeps `_Count * 72` from wrapping.
	/// </summary>
	internal unsafe static ProfileNode* AllocateNuNodes(ContainerHead* head, ulong _Count)
	{
		if (_Count > 256204778801521550UL)
		{
			ThrowLengthError();
		}
		ulong num = _Count * 72UL;
		void* ptr;
		// 57 nodes make 4104 bytes and go through AllocateAligned, 56 make 4032 and use `@new`,
		// and a zero count returns null.
		if (num >= 4096UL)
		{
			ptr = AllocateAligned(num);
		}
		else if (num != 0UL)
		{
			ptr = @new(num);
		}
		else
		{
			ptr = null;
		}
		return (ProfileNode*)ptr;
	}

	internal unsafe static ProfileAllocator* AsWsBase(ProfileAllocatorSource* source)
	{
		return (ProfileAllocator*)source;
	}

	internal unsafe static ProfileAllocator* AsWsBaseB(ProfileContainer* container)
	{
		return (ProfileAllocator*)container;
	}

	/// <summary>
	/// Matches the PlacementNew with the same tag. It has nothing to release because no memory was
	/// taken.
	/// </summary>
	internal unsafe static void delete(void* pointer, void* place, PlacementTagScopeC.__clr_placement_new_t tag)
	{
	}

	internal unsafe static void* PlacementNew(ulong size, void* _Where, PlacementTagScopeC.__clr_placement_new_t tag)
	{
		return _Where;
	}

	internal unsafe static ItemListData* ReturnPl(ItemListData* _Val)
	{
		return _Val;
	}

	internal unsafe static ItemListData* AsPlBase(ItemList* list)
	{
		return (ItemListData*)list;
	}

	internal unsafe static TReference* ReturnReferenceB(TReference* _Ptr)
	{
		return _Ptr;
	}

	internal unsafe static ReferenceAllocator* AsXcBaseC(ReferenceAllocatorSource* source)
	{
		return (ReferenceAllocator*)source;
	}

	internal unsafe static ReferenceAllocator* AsXcBaseD(ReferenceVector* vector)
	{
		return (ReferenceAllocator*)vector;
	}

	internal unsafe static void ReleaseXaBuffer(ReferenceVector* vector)
	{
		// Frees the reference storage by passing the whole vector to FreeReferences.
		FreeReferences(vector);
	}

	internal unsafe static ListItemValue* ReturnWyB(ListItemValue* _Val)
	{
		return _Val;
	}

	/// <summary>
	/// Returns the old node pointer and copies in the new one. `*_New_val` stays unchanged.
	/// </summary>
	internal unsafe static ListItemNode* ExchangeWxPtrB(ListItemNode** _Val, ListItemNode** _New_val)
	{
		ListItemNode* result = *_Val;
		*_Val = *_New_val;
		return result;
	}

	internal unsafe static void NoOpWxPtr(ListItemNode** _Obj)
	{
	}

	internal unsafe static void DestroyWxNode(ItemAllocator* _Al, ListItemNode* _Ptr)
	{
		// Frees one 88-byte node, the same per-item size that AllocateWxItems uses. The allocator
		// argument is ignored.
		delete((void*)_Ptr, 88UL);
	}

	internal unsafe static ItemAllocator* AsWpBaseC(ItemAllocatorSource* source)
	{
		return (ItemAllocator*)source;
	}

	internal unsafe static ItemAllocator* AsWpBaseD(ItemList* list)
	{
		return (ItemAllocator*)list;
	}

	internal unsafe static void ClearWpList(ItemList* list)
	{
		// The same list address is used both as the list data and as its allocator when the list
		// is cleared.
		ClearItemList((ItemListData*)list, (ItemAllocator*)list);
	}

	internal unsafe static void ClearWoList(ItemListOwner* owner)
	{
		// Clears the list held by the owner, using the owner's address for both the data and the
		// allocator.
		ClearItemList((ItemListData*)owner, (ItemAllocator*)owner);
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool CanReadDocumentVersion(TDocumentManager* manager, VersionedSource* Source, double WriteVersion)
	{
		// Returns true whatever the manager, source or `WriteVersion` is.
		return true;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool CanReadDocument(TDocumentManager* manager, DocumentSource* Source)
	{
		// Returns true for every source.
		return true;
	}

	internal unsafe static long GetSystemTimeG(long* _Time)
	{
		return _time64(_Time);
	}

	internal unsafe static TItem* ReadItem(RawRecordAq* record)
	{
		return *(TItem**)record;
	}

	internal unsafe static XmlCollection.const_iterator* BeginConstIterator(XmlCollection* collection, XmlCollection.const_iterator* result)
	{
		// Reads the const iterator as a mutable hash iterator and places it at the collection's
		// start through BeginHashIterator.
		BeginHashIterator((XmlCollection.iterator*)result, collection);
		return result;
	}

	internal unsafe static XmlCollection.const_iterator* InitConstIterator(XmlCollection.const_iterator* iterator, XmlCollection* Hash)
	{
		// Same positioning as BeginConstIterator, but it starts the iterator in place instead of
		// filling a separate result.
		BeginHashIterator((XmlCollection.iterator*)iterator, Hash);
		return iterator;
	}

	internal unsafe static int ReadCellValue(TItem.TCell* cell)
	{
		// Returns the first int stored in the cell.
		return *(int*)cell;
	}

	internal unsafe static TItem.TCellList* ResetCellList(TItem.TCellList* cellList)
	{
		// Resets the underlying hash and returns the same list so calls can be chained.
		ResetHash((XmlCollection*)cellList);
		return cellList;
	}

	internal unsafe static long GetSystemTimeH(long* _Time)
	{
		return _time64(_Time);
	}

	[SpecialName]
	internal unsafe static TRandomSeedList.TNamedSeedList* AssignNamedSeedList(TRandomSeedList.TNamedSeedList* target, TRandomSeedList.TNamedSeedList* source)
	{
		// Marked SpecialName, so it works as an assignment operator. The record collection of
		// `source` is assigned into `target`, and `target` is returned so chained assignments see
		// the new contents.
		AssignRecordCollection((RecordCollection*)target, (RecordCollection*)source);
		return target;
	}

	internal unsafe static TRandomSeedList* ReadRandomSeedList(RawRecordAz* record)
	{
		return *(TRandomSeedList**)record;
	}

	internal unsafe static TRandomSeedList.TNamedSeed* ReadRandomSeed(RawRecordAy* record)
	{
		return *(TRandomSeedList.TNamedSeed**)record;
	}

	internal unsafe static void* DisposeLcInfo(LC_INFO* info, uint flags)
	{
		// Always destroys the info. Its 504-byte block is freed only when bit 0 of `flags` is set,
		// and the address is returned in both cases.
		DestroyLcInfo(info);
		if ((flags & 1U) != 0U)
		{
			delete((void*)info, 504UL);
		}
		return (void*)info;
	}

	internal unsafe static LC_INFO* ReadLcInfo(RawRecordAb* record)
	{
		return *(LC_INFO**)record;
	}

	internal unsafe static TMatrix* ReadMatrix(RawRecordAu* record)
	{
		return *(TMatrix**)record;
	}

	internal unsafe static void delete(void* pointer, void* place, PlacementTagScopeD.__clr_placement_new_t tag)
	{
	}

	internal unsafe static void* PlacementNew(ulong size, void* _Where, PlacementTagScopeD.__clr_placement_new_t tag)
	{
		return _Where;
	}

	internal unsafe static long GetSystemTimeI(long* _Time)
	{
		return _time64(_Time);
	}

	internal unsafe static TMatrixList* ReadMatrixList(RawRecordAv* record)
	{
		return *(TMatrixList**)record;
	}

	internal unsafe static long GetSystemTimeJ(long* _Time)
	{
		return _time64(_Time);
	}

	internal unsafe static void AssignDoubleValue(DoubleValueHolder* holder, double* _Val)
	{
		// Passes the holder and the value pointer on to AssignDoubleValueCore unchanged.
		AssignDoubleValueCore(holder, _Val);
	}

	internal unsafe static TMSProfile* ReadMsProfile(RawRecordAs* record)
	{
		return *(TMSProfile**)record;
	}

	internal unsafe static void delete(void* pointer, void* place, PlacementTagScopeE.__clr_placement_new_t tag)
	{
	}

	internal unsafe static void* PlacementNew(ulong size, void* _Where, PlacementTagScopeE.__clr_placement_new_t tag)
	{
		return _Where;
	}

	internal unsafe static void DestroyMilestone(MilestoneAllocator* allocator, TMilestone* _Ptr)
	{
		// Destroys the milestone but does not free its memory. The allocator is not used.
		DestroyMilestoneCore(_Ptr);
	}

	internal unsafe static TMilestone* ReturnMilestone(TMilestone* _Ptr)
	{
		return _Ptr;
	}

	internal unsafe static MilestoneAllocator* AsXlBase(MilestoneAllocatorSource* source)
	{
		return (MilestoneAllocator*)source;
	}

	internal unsafe static MilestoneAllocator* AsXlBaseB(MilestoneList* list)
	{
		return (MilestoneAllocator*)list;
	}

	internal unsafe static TMSProfileList* ReadMsProfileList(RawRecordAt* record)
	{
		return *(TMSProfileList**)record;
	}

	internal unsafe static ReferenceIterator* AdvanceXo48(ReferenceIterator* iterator)
	{
		*(long*)iterator += 48L;
		return iterator;
	}

	internal unsafe static TReference* ReadReferenceFromXo(ReferenceIterator* iterator)
	{
		// Returns the reference address the iterator holds.
		return *(TReference**)iterator;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool IsNotEqualXp(ReferenceConstIterator* left, ReferenceConstIterator* _Right)
	{
		return !(*(long*)left == *(long*)_Right);
	}

	internal unsafe static TItem* ReadItemB(RawRecordAq* record)
	{
		return *(TItem**)record;
	}

	internal unsafe static TItemManager* ReadItemManager(RawRecordAr* record)
	{
		return *(TItemManager**)record;
	}

	internal unsafe static ReferenceIterator* CopyXaToXo(ReferenceVector* vector, ReferenceIterator* result)
	{
		*(long*)result = *(long*)vector;
		return result;
	}

	internal unsafe static void AssignMaInt(NativeBuffer* buffer, int* _Val)
	{
		// Forwards to AssignBufferInt with the same buffer and value pointer.
		AssignBufferInt(buffer, _Val);
	}

	internal unsafe static ReferenceIterator* SetXoReference(ReferenceIterator* iterator, TReference* reference, _Container_base0* container)
	{
		*(TReference**)iterator = reference;
		return iterator;
	}

	internal unsafe static void ReleaseXqBuffer(ElementBufferHolder* holder)
	{
		// The holder's first word is the element buffer address, and zero means it holds nothing.
		ulong num = *(ulong*)holder;
		if (num != 0UL)
		{
			// Called only for a non-zero address, so empty holders never reach FreeElements.
			FreeElements(num);
		}
	}

	internal unsafe static ElementIterator* AdvanceXr32(ElementIterator* iterator)
	{
		*(long*)iterator += 32L;
		return iterator;
	}

	internal unsafe static NodeHeadPointer* ReadXrElement(ElementIterator* iterator)
	{
		return *(NodeHeadPointer**)iterator;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool IsNotEqualXs(ElementConstIterator* left, ElementConstIterator* _Right)
	{
		return !(*(long*)left == *(long*)_Right);
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool IsEqualXp(ReferenceConstIterator* left, ReferenceConstIterator* _Right)
	{
		return *(long*)left == *(long*)_Right;
	}

	internal unsafe static ReferenceConstIterator* AdvanceXp48(ReferenceConstIterator* iterator)
	{
		*(long*)iterator += 48L;
		return iterator;
	}

	internal unsafe static TReference* ReadXpReference(ReferenceConstIterator* iterator)
	{
		return *(TReference**)iterator;
	}

	internal unsafe static ReferenceConstIterator* SetXpReference(ReferenceConstIterator* iterator, TReference* _Parg, _Container_base0* _Pvector)
	{
		*(TReference**)iterator = _Parg;
		return iterator;
	}

	internal unsafe static ElementVectorBase* AsVnBase(NativeVector* vector)
	{
		return (ElementVectorBase*)vector;
	}

	internal unsafe static void ValidateElementRange(NativeVector* vector, NodeHeadPointer* first, NodeHeadPointer* last)
	{
	}

	internal unsafe static ElementIterator* CopyVkToXr(NativeVector* vector, ElementIterator* result)
	{
		*(long*)result = *(long*)vector;
		return result;
	}

	internal unsafe static ElementVectorBase* ReturnVnAlloc(ElementVectorBase* allocator, ElementVectorBase* _Al)
	{
		return allocator;
	}

	internal unsafe static ElementIterator* SetXrElement(ElementIterator* iterator, NodeHeadPointer* element, _Container_base0* container)
	{
		*(NodeHeadPointer**)iterator = element;
		return iterator;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal unsafe static bool IsEqualXs(ElementConstIterator* left, ElementConstIterator* _Right)
	{
		return *(long*)left == *(long*)_Right;
	}

	internal unsafe static ElementConstIterator* AdvanceXs32(ElementConstIterator* iterator)
	{
		*(long*)iterator += 32L;
		return iterator;
	}

	internal unsafe static ElementConstIterator* SetXsElement(ElementConstIterator* iterator, NodeHeadPointer* _Parg, _Container_base0* _Pvector)
	{
		*(NodeHeadPointer**)iterator = _Parg;
		return iterator;
	}

	internal unsafe static void ValidateXpPair(ReferenceConstIterator* left, ReferenceConstIterator* _Right)
	{
	}

	internal unsafe static ElementVectorBase* AsVnBaseB(ElementVectorData* data)
	{
		return (ElementVectorBase*)data;
	}

	internal unsafe static NodeHeadPointer* AllocateElements(ElementVectorBase* allocator, ulong _Count)
	{
		// Elements are 32 bytes each. The bound times 32 is still a valid ulong, so the size below
		// cannot overflow.
		if (_Count > 576460752303423487UL)
		{
			ThrowLengthError();
		}
		ulong num = _Count * 32UL;
		void* ptr;
		// The comparison is `>=`, so 128 elements (exactly 4096 bytes) take the aligned path, 127
		// elements (4064 bytes) use `@new`, and 0 gives null.
		if (num >= 4096UL)
		{
			ptr = AllocateAligned(num);
		}
		else if (num != 0UL)
		{
			ptr = @new(num);
		}
		else
		{
			ptr = null;
		}
		return (NodeHeadPointer*)ptr;
	}

	internal unsafe static void ValidateXsPair(ElementConstIterator* left, ElementConstIterator* _Right)
	{
	}

	internal unsafe static ElementValue* ReturnXf(ElementValue* _Val)
	{
		return _Val;
	}

	internal unsafe static NodeHeadPointer* ReturnEf(NodeHeadPointer* _Arg)
	{
		return _Arg;
	}

	internal unsafe static NodeHeadPointer* CopyElementRange(NativeVector* vector, NodeHeadPointer* _First, NodeHeadPointer* _Last, NodeHeadPointer* _Dest)
	{
		// Reinterprets the vector as its allocator and copies [`_First`, `_Last`) to `_Dest`
		// through CopyElements, returning that call's result.
		return CopyElements(_First, _Last, _Dest, (ElementVectorBase*)vector);
	}

	internal unsafe static VectorLink* ReturnVl(VectorLink* _Val)
	{
		return _Val;
	}
}
