internal unsafe partial class Module1
{
	/// <summary>
	/// Two records are equal when their first 8 bytes, read as one long, match. Bytes after those 8
	/// are never compared, and every other method here whose name ends in Equals uses this same
	/// test.
	/// </summary>
	internal static bool RawRecordAuEquals(RawRecordAu* self, RawRecordAu* Right)
	{
		bool result = *(long*)self == *(long*)Right;
		return result;
	}

	internal static bool RawRecordAvEquals(RawRecordAv* self, RawRecordAv* Right)
	{
		bool result = *(long*)self == *(long*)Right;
		return result;
	}

	/// <summary>
	/// The record's first 8 bytes hold the list's address, and the cast turns that long back into a
	/// pointer. Because RawRecordAvEquals compares those same 8 bytes, two records are equal
	/// exactly when they lead to the same list. A zero there comes back as null.
	/// </summary>
	internal static TMatrixList* DerefMatrixList(RawRecordAv* self)
	{
		return (TMatrixList*)(*(long*)self);
	}

	internal static bool RawRecordAyEquals(RawRecordAy* self, RawRecordAy* Right)
	{
		bool result = *(long*)self == *(long*)Right;
		return result;
	}

	internal static bool RawRecordAzEquals(RawRecordAz* self, RawRecordAz* Right)
	{
		bool result = *(long*)self == *(long*)Right;
		return result;
	}

	/// <summary>
	/// Follows the same pattern as DerefMatrixList: the first 8 bytes are returned as the list
	/// pointer with no other step. RawRecordAzEquals therefore matches records that share one seed
	/// list.
	/// </summary>
	internal static TRandomSeedList* DerefRandomSeedList(RawRecordAz* self)
	{
		return (TRandomSeedList*)(*(long*)self);
	}

	internal static bool ColumnSpanEquals(ColumnSpan* self, ColumnSpan* Right)
	{
		bool result = *(long*)self == *(long*)Right;
		return result;
	}

	internal static bool RawRecordZEquals(RawRecordZ* self, RawRecordZ* Right)
	{
		bool result = *(long*)self == *(long*)Right;
		return result;
	}

	internal static bool HyperlinkRefEquals(HyperlinkRef* self, HyperlinkRef* Right)
	{
		bool result = *(long*)self == *(long*)Right;
		return result;
	}

	/// <summary>
	/// The token list address is the first 8 bytes of the hyperlink reference, so
	/// HyperlinkRefEquals amounts to comparing token list addresses.
	/// </summary>
	internal static TTokenList* DerefTokenList(HyperlinkRef* self)
	{
		return (TTokenList*)(*(long*)self);
	}

	internal static bool RawRecordAbEquals(RawRecordAb* self, RawRecordAb* Right)
	{
		bool result = *(long*)self == *(long*)Right;
		return result;
	}

	internal static bool ValidationRangeEquals(ValidationRange* self, ValidationRange* Right)
	{
		bool result = *(long*)self == *(long*)Right;
		return result;
	}

	internal static bool RawRecordBaEquals(RawRecordBa* self, RawRecordBa* Right)
	{
		bool result = *(long*)self == *(long*)Right;
		return result;
	}

	internal static bool SheetSizeEquals(SheetSize* self, SheetSize* Right)
	{
		bool result = *(long*)self == *(long*)Right;
		return result;
	}

	/// <summary>
	/// The risk spec list pointer is the first 8 bytes of the record. Equality on SheetSize
	/// therefore means both records refer to the same list object, not to lists with equal
	/// contents.
	/// </summary>
	internal static TRiskSpecList* DerefRiskSpecList(SheetSize* self)
	{
		return (TRiskSpecList*)(*(long*)self);
	}

	internal static bool RawRecordAlEquals(RawRecordAl* self, RawRecordAl* Right)
	{
		bool result = *(long*)self == *(long*)Right;
		return result;
	}

	internal static bool RawRecordApEquals(RawRecordAp* self, RawRecordAp* Right)
	{
		bool result = *(long*)self == *(long*)Right;
		return result;
	}

	internal static bool RawRecordAgEquals(RawRecordAg* self, RawRecordAg* Right)
	{
		bool result = *(long*)self == *(long*)Right;
		return result;
	}

	/// <summary>
	/// Reads the results object's address from the record's first 8 bytes. No offset is added.
	/// </summary>
	internal static TCaseResults* DerefCaseResults(RawRecordAg* self)
	{
		return (TCaseResults*)(*(long*)self);
	}

	internal static bool RawRecordBbEquals(RawRecordBb* self, RawRecordBb* Right)
	{
		bool result = *(long*)self == *(long*)Right;
		return result;
	}

	/// <summary>
	/// Reads the manager's address from the first 8 bytes. RawRecordBbEquals compares that same
	/// address.
	/// </summary>
	internal static TResultsManager* DerefResultsManager(RawRecordBb* self)
	{
		return (TResultsManager*)(*(long*)self);
	}

	internal static bool RawRecordAjEquals(RawRecordAj* self, RawRecordAj* Right)
	{
		bool result = *(long*)self == *(long*)Right;
		return result;
	}

	/// <summary>
	/// Reads the config manager's address from the record's first 8 bytes, in the same way as the
	/// other Deref methods.
	/// </summary>
	internal static TConfigManager* DerefConfigManager(RawRecordAj* self)
	{
		return (TConfigManager*)(*(long*)self);
	}

	internal static bool DrawingAnchorEquals(DrawingAnchor* self, DrawingAnchor* Right)
	{
		bool result = *(long*)self == *(long*)Right;
		return result;
	}

	internal static bool RawRecordAoEquals(RawRecordAo* self, RawRecordAo* Right)
	{
		bool result = *(long*)self == *(long*)Right;
		return result;
	}

	internal static bool FilterRangeEquals(FilterRange* self, FilterRange* Right)
	{
		bool result = *(long*)self == *(long*)Right;
		return result;
	}

	internal static bool MergedRegionEquals(MergedRegion* self, MergedRegion* Right)
	{
		bool result = *(long*)self == *(long*)Right;
		return result;
	}

	/// <summary>
	/// The reference is one raw pointer into an array of TItem* slots, so equality means both point
	/// at the same slot.
	/// </summary>
	internal static bool ItemRefEquals(std.ItemRef* self, std.ItemRef* _Right)
	{
		bool result = *(long*)self == *(long*)_Right;
		return result;
	}

	/// <summary>
	/// Steps to the next slot, because 8 bytes is the size of one TItem* pointer. A reference at
	/// byte 16 of the array moves to byte 24. There is no bound test, so callers compare with an
	/// end reference first.
	/// </summary>
	internal static std.ItemRef* ItemRefIncrement(std.ItemRef* self)
	{
		*(long*)self += 8L;
		return self;
	}

	/// <summary>
	/// Returns the slot address itself, not the TItem* stored in it. Callers dereference once more
	/// to reach the item.
	/// </summary>
	internal static TItem** ItemRefDeref(std.ItemRef* self)
	{
		return (TItem**)(*(long*)self);
	}

	/// <summary>
	/// Only the slot pointer is stored. _Pvector is accepted but never read, so the reference keeps
	/// no link to its container.
	/// </summary>
	internal static std.ItemRef* InitItemRef(std.ItemRef* self, TItem** _Parg, std._Container_base0* _Pvector)
	{
		*(long*)self = (long)_Parg;
		return self;
	}

	internal static bool RawRecordAcEquals(RawRecordAc* self, RawRecordAc* Right)
	{
		bool result = *(long*)self == *(long*)Right;
		return result;
	}

	internal static bool TaggedItemRefEquals(std.TaggedItemRef* self, std.TaggedItemRef* _Right)
	{
		bool result = *(long*)self == *(long*)_Right;
		return result;
	}

	/// <summary>
	/// As with InitItemRef, only _Parg is kept and the container argument is ignored.
	/// </summary>
	internal static std.TaggedItemRef* InitTaggedItemRef(std.TaggedItemRef* self, TTagManager.TTaggedItem* _Parg, std._Container_base0* _Pvector)
	{
		*(long*)self = (long)_Parg;
		return self;
	}

	/// <summary>
	/// The case pointer sits 16 bytes past the node address held in the reference. A node at byte
	/// 400 therefore gives its value slot at byte 416.
	/// </summary>
	internal static TCase** CaseRefValue(std.CaseRef* self)
	{
		return (TCase**)(*(long*)self + 16);
	}

	/// <summary>
	/// Stores only the node pointer; _Plist is not kept.
	/// </summary>
	internal static std.CaseIteratorBase* ResetCaseIteratorBase(std.CaseIteratorBase* self, std.CaseSource* _Pnode, std.CaseAllocator* _Plist)
	{
		*(long*)self = (long)_Pnode;
		return self;
	}

	internal static bool RawRecordAfEquals(RawRecordAf* self, RawRecordAf* Right)
	{
		bool result = *(long*)self == *(long*)Right;
		return result;
	}

	internal static bool RawRecordArEquals(RawRecordAr* self, RawRecordAr* Right)
	{
		bool result = *(long*)self == *(long*)Right;
		return result;
	}

	internal static bool RawRecordAaEquals(RawRecordAa* self, RawRecordAa* Right)
	{
		bool result = *(long*)self == *(long*)Right;
		return result;
	}

	internal static bool RawRecordAeEquals(RawRecordAe* self, RawRecordAe* Right)
	{
		bool result = *(long*)self == *(long*)Right;
		return result;
	}

	internal static bool RawRecordAsEquals(RawRecordAs* self, RawRecordAs* Right)
	{
		bool result = *(long*)self == *(long*)Right;
		return result;
	}

	internal static bool SheetRowRangeEquals(SheetRowRange* self, SheetRowRange* Right)
	{
		bool result = *(long*)self == *(long*)Right;
		return result;
	}

	internal static bool NamedRangeRefEquals(NamedRangeRef* self, NamedRangeRef* Right)
	{
		bool result = *(long*)self == *(long*)Right;
		return result;
	}

	internal static bool RawRecordAkEquals(RawRecordAk* self, RawRecordAk* Right)
	{
		bool result = *(long*)self == *(long*)Right;
		return result;
	}

	/// <summary>
	/// The body is empty: no comparison is made between the two references, and the method returns
	/// at once.
	/// </summary>
	internal static void CheckProfileRefCompat(std.ProfileRef* self, std.ProfileRef* _Right)
	{
	}

	/// <summary>
	/// Unlike the 8-byte pointer steps elsewhere, this advances by 160 bytes. Together with
	/// ProfileRefDeref handing back the current address as a TMilestone*, this means the milestones
	/// lie inline, one every 160 bytes. A reference at byte 0 moves to byte 160.
	/// </summary>
	internal static std.ProfileRef* ProfileRefIncrement(std.ProfileRef* self)
	{
		*(long*)self += 160L;
		return self;
	}

	internal static TMilestone* ProfileRefDeref(std.ProfileRef* self)
	{
		return (TMilestone*)(*(long*)self);
	}

	/// <summary>
	/// inu receives the head and the stored pointer first. The first 8 bytes are then read again,
	/// and that address is freed as a 24-byte block. So inu must finish with the node before the
	/// delete, and whatever inu leaves in those 8 bytes is what gets freed.
	/// </summary>
	internal static void FreeCaseListHead(std.CaseListHead* self)
	{
		inu((std.nf*)(void*)self, *(long*)self);
		@delete((void*)(*(long*)self), 24uL);
	}

	/// <summary>
	/// Returns self unchanged; no field of _Al is read.
	/// </summary>
	internal static std.na* CopyAllocator(std.na* self, std.na* _Al)
	{
		return self;
	}

	/// <summary>
	/// The count is the first 8 bytes of the value, returned as is with no unit conversion.
	/// </summary>
	internal static long ChronoCount(std.chrono.ChronoValue* self)
	{
		return *(long*)self;
	}

	/// <summary>
	/// The column value begins 28 bytes into the node whose address the reference holds.
	/// </summary>
	internal static std.ColumnIteratorBase* ColumnRefValue(std.ColumnRef* self)
	{
		return (std.ColumnIteratorBase*)((byte*)(*(long*)self) + 28);
	}

	/// <summary>
	/// A fresh iterator holds a zero pointer. Every parameterless Init...Iterator method in this
	/// class starts the same way, so two fresh iterators of one kind compare equal under the
	/// matching Equals method.
	/// </summary>
	internal static std.ko* InitSectionIterator(std.ko* self)
	{
		*(long*)self = 0L;
		return self;
	}

	internal static std.kt* InitProfileIterator(std.kt* self)
	{
		*(long*)self = 0L;
		return self;
	}

	internal static std.kw* InitMatrixIterator(std.kw* self)
	{
		*(long*)self = 0L;
		return self;
	}

	internal static std.lm* InitRiskCdfIterator(std.lm* self)
	{
		*(long*)self = 0L;
		return self;
	}

	/// <summary>
	/// Moves one 8-byte TSection* slot forward. There is no bound test, so the caller compares with
	/// an end iterator before stepping or dereferencing.
	/// </summary>
	internal static std.ko* SectionIteratorIncrement(std.ko* self)
	{
		*(long*)self += 8L;
		return self;
	}

	/// <summary>
	/// Returns the slot, not the section; one more dereference gives the TSection*.
	/// </summary>
	internal static TSection** SectionIteratorDeref(std.ko* self)
	{
		return (TSection**)(*(long*)self);
	}

	/// <summary>
	/// When the != test yields 0 the method returns false, and otherwise true. This is the same
	/// answer as a plain != on the first 8 bytes: true exactly when the two stored pointers differ.
	/// </summary>
	internal static bool SectionConstIteratorNotEquals(std.nb* self, std.nb* _Right)
	{
		bool result;
		if ((byte)((*(long*)self != *(long*)_Right) ? 1 : 0) == 0)
		{
			result = false;
			return result;
		}
		result = true;
		return result;
	}

	internal static bool SectionConstIteratorEquals(std.nb* self, std.nb* _Right)
	{
		bool result = *(long*)self == *(long*)_Right;
		return result;
	}

	internal static std.nb* InitSectionConstIterator(std.nb* self)
	{
		*(long*)self = 0L;
		return self;
	}

	internal static void CheckItemRefCompat(std.ItemRef* self, std.ItemRef* _Right)
	{
	}

	internal static void CheckTaggedItemRefCompat(std.TaggedItemRef* self, std.TaggedItemRef* _Right)
	{
		// no-op
	}

	/// <summary>
	/// The caller's iterator storage and the collection are handed to ili, and the same iterator
	/// pointer is returned. No iterator is allocated here.
	/// </summary>
	internal static ItemCollection.const_iterator* GetItemCollectionIterator(ItemCollection* self, ItemCollection.const_iterator* iterator)
	{
		ili((ItemCollection.iterator*)iterator, self);
		return iterator;
	}

	/// <summary>
	/// Steps one 8-byte TMatrix* slot, just as the section iterator steps through TSection* slots.
	/// </summary>
	internal static std.kw* MatrixIteratorIncrement(std.kw* self)
	{
		*(long*)self += 8L;
		return self;
	}

	internal static TMatrix** MatrixIteratorDeref(std.kw* self)
	{
		return (TMatrix**)(*(long*)self);
	}

	/// <summary>
	/// Uses the same two-branch test as SectionConstIteratorNotEquals: true only when the stored
	/// pointers differ.
	/// </summary>
	internal static bool MatrixConstIteratorNotEquals(std.nc* self, std.nc* _Right)
	{
		bool result;
		if ((byte)((*(long*)self != *(long*)_Right) ? 1 : 0) == 0)
		{
			result = false;
			return result;
		}
		result = true;
		return result;
	}

	internal static bool MatrixConstIteratorEquals(std.nc* self, std.nc* _Right)
	{
		bool result = *(long*)self == *(long*)_Right;
		return result;
	}

	internal static std.nc* InitMatrixConstIterator(std.nc* self)
	{
		*(long*)self = 0L;
		return self;
	}

	/// <summary>
	/// Steps one 8-byte TMSProfile* slot. This iterator walks pointers, unlike ProfileRefIncrement,
	/// which walks 160-byte inline elements.
	/// </summary>
	internal static std.kt* ProfileIteratorIncrement(std.kt* self)
	{
		*(long*)self += 8L;
		return self;
	}

	internal static TMSProfile** ProfileIteratorDeref(std.kt* self)
	{
		return (TMSProfile**)(*(long*)self);
	}

	internal static bool ProfileConstIteratorNotEquals(std.nd* self, std.nd* _Right)
	{
		bool result;
		if ((byte)((*(long*)self != *(long*)_Right) ? 1 : 0) == 0)
		{
			result = false;
			return result;
		}
		result = true;
		return result;
	}

	internal static bool ProfileConstIteratorEquals(std.nd* self, std.nd* _Right)
	{
		bool result = *(long*)self == *(long*)_Right;
		return result;
	}

	internal static std.nd* InitProfileConstIterator(std.nd* self)
	{
		*(long*)self = 0L;
		return self;
	}

	/// <summary>
	/// Copies only the first 8 bytes, the raw slot pointer, from source into target, and returns
	/// target.
	/// </summary>
	internal static std.ko* ToSectionIterator(std.my* source, std.ko* target)
	{
		*(long*)target = *(long*)source;
		return target;
	}

	/// <summary>
	/// Steps one 8-byte TRiskCDFSpec* slot with no bound test.
	/// </summary>
	internal static std.lm* RiskCdfIteratorIncrement(std.lm* self)
	{
		*(long*)self += 8L;
		return self;
	}

	internal static TRiskCDFSpec** RiskCdfIteratorDeref(std.lm* self)
	{
		return (TRiskCDFSpec**)(*(long*)self);
	}

	/// <summary>
	/// Uses the same two-branch inequality as the other const-iterator NotEquals methods.
	/// </summary>
	internal static bool RiskCdfConstIteratorNotEquals(std.ne* self, std.ne* _Right)
	{
		bool result;
		if ((byte)((*(long*)self != *(long*)_Right) ? 1 : 0) == 0)
		{
			result = false;
			return result;
		}
		result = true;
		return result;
	}

	internal static bool RiskCdfConstIteratorEquals(std.ne* self, std.ne* _Right)
	{
		bool result = *(long*)self == *(long*)_Right;
		return result;
	}

	internal static std.ne* InitRiskCdfConstIterator(std.ne* self)
	{
		*(long*)self = 0L;
		return self;
	}

	internal static std.nf* GetCaseListAllocator(std.CaseListHead* self)
	{
		return (std.nf*)self;
	}

	/// <summary>
	/// Allocates room for _Count case nodes of 24 bytes each. Any count above the limit goes to ThrowLengthError
	/// before the multiply, so the byte count cannot wrap past 64 bits.
	/// </summary>
	internal static std.CaseSource* AllocateCaseNodes(std.nf* _Al, ulong _Count)
	{
		if (_Count > 768614336404564650L)
		{
			ThrowLengthError();
		}
		// A worked example of the size split: 170 nodes make 4080 bytes and use new, while 171
		// nodes make 4104 bytes and use AllocateLarge.
		ulong byteCount = _Count * 24;
		// Requests of 4096 bytes or more go through AllocateLarge and smaller ones through new. A zero count
		// allocates nothing and yields null, so callers must accept a null block for an empty
		// request.
		void* memory = (void*)((byteCount >= 4096) ? AllocateLarge(byteCount) : ((byteCount != 0L) ? @new(byteCount) : null));
		return (std.CaseSource*)memory;
	}

	/// <summary>
	/// This overload seeds the iterator with a slot pointer and ignores _Pvector.
	/// </summary>
	internal static std.ko* InitSectionIterator(std.ko* self, TSection** _Parg, std._Container_base0* _Pvector)
	{
		*(long*)self = (long)_Parg;
		return self;
	}

	internal static void CheckSectionConstIteratorCompat(std.nb* self, std.nb* _Right)
	{
	}

	/// <summary>
	/// The const iterator steps exactly like the non-const one, one 8-byte slot.
	/// </summary>
	internal static std.nb* SectionConstIteratorIncrement(std.nb* self)
	{
		*(long*)self += 8L;
		return self;
	}

	internal static TSection** SectionConstIteratorDeref(std.nb* self)
	{
		return (TSection**)(*(long*)self);
	}

	internal static std.nb* InitSectionConstIterator(std.nb* self, TSection** _Parg, std._Container_base0* _Pvector)
	{
		*(long*)self = (long)_Parg;
		return self;
	}

	/// <summary>
	/// Makes the same ili call as GetItemCollectionIterator, with the iterator storage as the first
	/// parameter and the collection as the second.
	/// </summary>
	internal static ItemCollection.const_iterator* InitItemCollectionIterator(ItemCollection.const_iterator* self, ItemCollection* Hash)
	{
		ili((ItemCollection.iterator*)self, Hash);
		return self;
	}

	internal static void CheckMatrixConstIteratorCompat(std.nc* self, std.nc* _Right)
	{
	}

	internal static std.nc* MatrixConstIteratorIncrement(std.nc* self)
	{
		*(long*)self += 8L;
		return self;
	}

	internal static TMatrix** MatrixConstIteratorDeref(std.nc* self)
	{
		return (TMatrix**)(*(long*)self);
	}

	internal static void CheckProfileConstIteratorCompat(std.nd* self, std.nd* _Right)
	{
	}

	internal static std.nd* ProfileConstIteratorIncrement(std.nd* self)
	{
		*(long*)self += 8L;
		return self;
	}

	internal static TMSProfile** ProfileConstIteratorDeref(std.nd* self)
	{
		return (TMSProfile**)(*(long*)self);
	}

	internal static void CheckRiskCdfConstIteratorCompat(std.ne* self, std.ne* _Right)
	{
	}

	internal static std.ne* RiskCdfConstIteratorIncrement(std.ne* self)
	{
		*(long*)self += 8L;
		return self;
	}

	internal static TRiskCDFSpec** RiskCdfConstIteratorDeref(std.ne* self)
	{
		return (TRiskCDFSpec**)(*(long*)self);
	}

	/// <summary>
	/// The allocator is the object itself reinterpreted, so no offset or field read is involved.
	/// </summary>
	internal static std.nf* GetNodeAllocator(std.ni* self)
	{
		return (std.nf*)self;
	}

	internal static void DestroyCaseAllocator(std.CaseAllocator* self)
	{
	}

	/// <summary>
	/// Ties go to right. With 7 and 7 the right value is returned, and with 3 and 9 the result is
	/// 9. Widening to long does not change the comparison for int inputs.
	/// </summary>
	internal static int Max(int* left, int* right)
	{
		long rightValue = *right;
		int result = *left;
		if (rightValue >= result)
		{
			result = (int)rightValue;
		}
		return result;
	}

	/// <summary>
	/// Ties also go to right, because the left value replaces the result only when it is strictly
	/// smaller. So 4 and 4 return *right, while 2 and 5 return 2.
	/// </summary>
	internal static int Min(int* left, int* right)
	{
		long leftValue = *left;
		int result = *right;
		if (leftValue < result)
		{
			result = (int)leftValue;
		}
		return result;
	}

	/// <summary>
	/// Returns its argument; the pointer already is the address, so nothing is computed.
	/// </summary>
	internal static std.nj* AddressOf(std.nj* _Val)
	{
		return _Val;
	}

	internal static std.nk* AddressOf(std.nk* _Val)
	{
		return _Val;
	}

	/// <summary>
	/// Returns its argument unchanged; no copy or move of the pointee takes place.
	/// </summary>
	internal static std.nl* Forward(std.nl* _Arg)
	{
		return _Arg;
	}

	/// <summary>
	/// Reads the old 8-byte pointer, stores the new one in its place and returns the old one. The
	/// caller thereby takes over whatever the slot used to hold.
	/// </summary>
	internal static int* Exchange(int** _Val, void** _New_val)
	{
		long result = *(long*)_Val;
		*(long*)_Val = *(long*)_New_val;
		return (int*)result;
	}

	internal static std.CaseAllocator* AddressOf(std.CaseAllocator* _Val)
	{
		return _Val;
	}

	internal static std.CaseListHead* AddressOf(std.CaseListHead* _Val)
	{
		return _Val;
	}

	internal static std.NativeBlock* Forward(std.NativeBlock* _Arg)
	{
		return _Arg;
	}

	internal static std.ColumnIteratorBase* AddressOf(std.ColumnIteratorBase* _Val)
	{
		return _Val;
	}

	/// <summary>
	/// Copies the 8-byte pointer into the target slot; no other construction step runs.
	/// </summary>
	internal static void ConstructInPlace(std.CaseSource** _Obj, std.CaseSource** value)
	{
		*(long*)_Obj = *(long*)value;
	}

	/// <summary>
	/// Frees with a size of 24 bytes, the per-node size used by AllocateCaseNodes. The allocator
	/// argument is not used.
	/// </summary>
	internal static void DeallocateCaseNode(std.nf* _Al, std.CaseSource* _Ptr)
	{
		void* memory = (void*)_Ptr;
		@delete(memory, 24uL);
	}

	/// <summary>
	/// The body is empty, so swapping allocators leaves both untouched.
	/// </summary>
	internal static void SwapAllocators(std.nf* _Left, std.nf* _Right)
	{
	}

	internal static std.NodeAllocatorBase* Forward(std.NodeAllocatorBase* _Arg)
	{
		return _Arg;
	}

	internal static std.nq* AddressOf(std.nq* _Val)
	{
		return _Val;
	}

	/// <summary>
	/// Swaps through a temporary so that neither value is lost midway. The other Swap,
	/// SwapCaseSource and SwapNodeRef methods follow the same three-step order.
	/// </summary>
	internal static void Swap(std.CaseSource** _Left, std.CaseSource** _Right)
	{
		std.CaseSource* ptr = (std.CaseSource*)(long)(*(long*)_Left);
		*(long*)_Left = (long)(*(std.CaseSource**)_Right);
		*(long*)_Right = (long)ptr;
	}

	/// <summary>
	/// For example, 5 and 9 become 9 and 5.
	/// </summary>
	internal static void Swap(ulong* _Left, ulong* _Right)
	{
		ulong temp = (ulong)(*(long*)_Left);
		*(long*)_Left = (long)(*(ulong*)_Right);
		*(long*)_Right = (long)temp;
	}

	internal static void Swap(std.NodeRef** _Left, std.NodeRef** _Right)
	{
		std.NodeRef* ptr = (std.NodeRef*)(*(long*)_Left);
		*(long*)_Left = (long)(*(std.NodeRef**)_Right);
		*(long*)_Right = (long)ptr;
	}

	internal static std.nf* SelectAllocator(std.nf* allocator)
	{
		return allocator;
	}

	internal static void SwapCaseSource(std.CaseSource** _Left, std.CaseSource** _Right)
	{
		std.CaseSource* ptr = (std.CaseSource*)(*(long*)_Left);
		*(long*)_Left = (long)(*(std.CaseSource**)_Right);
		*(long*)_Right = (long)ptr;
	}

	internal static void SwapNodeRef(std.NodeRef** _Left, std.NodeRef** _Right)
	{
		std.NodeRef* ptr = (std.NodeRef*)(long)(*(long*)_Left);
		*(long*)_Left = (long)(*(std.NodeRef**)_Right);
		*(long*)_Right = (long)ptr;
	}

	internal static int** Forward(int** _Arg)
	{
		return _Arg;
	}

	/// <summary>
	/// Frees a 72-byte block; _Al is not consulted.
	/// </summary>
	internal static void DeallocateContainerNode(std.ContainerHead* _Al, std.nu* _Ptr)
	{
		void* memory = (void*)_Ptr;
		@delete(memory, 72uL);
	}

	internal static std.na* Forward(std.na* _Arg)
	{
		return _Arg;
	}

	internal static std.CaseSource** AddressOf(std.CaseSource** _Val)
	{
		return _Val;
	}

	/// <summary>
	/// Returns the same address typed as void*.
	/// </summary>
	internal static void* VoidifyIterator(std.CaseSource** _It)
	{
		return _It;
	}

	internal static std.CaseSource** Forward(std.CaseSource** _Arg)
	{
		return _Arg;
	}

	/// <summary>
	/// Does the same as DeallocateCaseNode: one 24-byte delete, with the allocator unused.
	/// </summary>
	internal static void FreeCaseNode(std.nf* _Al, std.CaseSource* _Ptr)
	{
		void* memory = (void*)_Ptr;
		@delete(memory, 24uL);
	}

	/// <summary>
	/// The body is empty, so destroying the slot does not touch the node it points to.
	/// </summary>
	internal static void DestroyCaseSourcePtr(std.CaseSource** _Obj)
	{
	}

	internal static std.nf* Forward(std.nf* _Arg)
	{
		return _Arg;
	}

	internal static ulong* Forward(ulong* _Arg)
	{
		return _Arg;
	}

	internal static std.CaseSource** Move(std.CaseSource** _Arg)
	{
		return _Arg;
	}

	internal static std.NodeRef** Forward(std.NodeRef** _Arg)
	{
		return _Arg;
	}

	/// <summary>
	/// Behaves like the int** Exchange above: the old pointer is returned and the new one is left
	/// in its place.
	/// </summary>
	internal static std.nu* Exchange(std.nu** _Val, std.nu** _New_val)
	{
		long result = *(long*)_Val;
		*(long*)_Val = *(long*)_New_val;
		return (std.nu*)result;
	}

	internal static TCase** AddressOf(TCase** _Val)
	{
		return _Val;
	}

	/// <summary>
	/// The body is empty. Destroying the TCase* slot leaves the case object it points to alive.
	/// </summary>
	internal static void DestroyCase(std.nf* __unnamed000, TCase** _Ptr)
	{
	}

	internal static TCompatibilityError* AddressOf(TCompatibilityError* _Val)
	{
		return _Val;
	}

	/// <summary>
	/// nfn runs on the object first. The 40-byte block is released only when bit 0 of flags is set,
	/// yet self is returned either way. With flags 1 the returned pointer refers to freed memory;
	/// with flags 0 the memory stays with the caller.
	/// </summary>
	internal static void* DeleteCompatibilityError(TCompatibilityError* self, uint flags)
	{
		nfn(self);
		if ((flags & 1u) != 0)
		{
			@delete(self, 40uL);
		}
		return self;
	}

	/// <summary>
	/// Runs nfn on the object but frees no memory, leaving the storage with whoever owns it.
	/// </summary>
	internal static void DestroyCompatibilityError(std.ContainerHead* __unnamed000, TCompatibilityError* _Ptr)
	{
		nfn(_Ptr);
	}

	internal static void DestroyNodePtr(std.nu** _Obj)
	{
	}

	/// <summary>
	/// Hands the iterator storage and the collection to ipf, then returns the iterator.
	/// </summary>
	internal static ValueCollection.const_iterator* InitValueCollectionIterator(ValueCollection.const_iterator* self, ValueCollection* Hash)
	{
		ipf((ValueCollection.iterator*)self, Hash);
		return self;
	}

	internal static ValueCollection.const_iterator* GetValueCollectionIterator(ValueCollection* self, ValueCollection.const_iterator* iterator)
	{
		ipf((ValueCollection.iterator*)iterator, self);
		return iterator;
	}

	internal static TResultsManager.iterator* ResultsManagerBegin(TResultsManager* self, TResultsManager.iterator* iterator)
	{
		nfp(iterator, self);
		return iterator;
	}

	/// <summary>
	/// Unlike ResultsManagerBegin, nfp here receives only the iterator; self is not passed on.
	/// </summary>
	internal static TResultsManager.iterator* ResultsManagerEnd(TResultsManager* self, TResultsManager.iterator* iterator)
	{
		nfp(iterator);
		return iterator;
	}

	/// <summary>
	/// Copies the raw slot pointer from source into target, as ToSectionIterator does.
	/// </summary>
	internal static std.lm* ToRiskCdfIterator(std.nw* source, std.lm* target)
	{
		*(long*)target = *(long*)source;
		return target;
	}

	internal static std.ne* InitRiskCdfConstIterator(std.ne* self, TRiskCDFSpec** _Parg, std._Container_base0* _Pvector)
	{
		*(long*)self = (long)_Parg;
		return self;
	}

	internal static std.lm* InitRiskCdfIterator(std.lm* self, TRiskCDFSpec** _Parg, std._Container_base0* _Pvector)
	{
		*(long*)self = (long)_Parg;
		return self;
	}

	internal static std.nx* AddressOf(std.nx* _Val)
	{
		return _Val;
	}

	internal static RecordCollection.const_iterator* InitRecordCollectionIterator(RecordCollection.const_iterator* self, RecordCollection* Hash)
	{
		ims((RecordCollection.iterator*)self, Hash);
		return self;
	}

	internal static RecordCollection.const_iterator* GetRecordCollectionIterator(RecordCollection* self, RecordCollection.const_iterator* iterator)
	{
		ims((RecordCollection.iterator*)iterator, self);
		return iterator;
	}

	internal static std.kw* ToMatrixIterator(std.ny* source, std.kw* target)
	{
		*(long*)target = *(long*)source;
		return target;
	}

	internal static std.nc* InitMatrixConstIterator(std.nc* self, TMatrix** _Parg, std._Container_base0* _Pvector)
	{
		*(long*)self = (long)_Parg;
		return self;
	}

	internal static std.kw* InitMatrixIterator(std.kw* self, TMatrix** _Parg, std._Container_base0* _Pvector)
	{
		*(long*)self = (long)_Parg;
		return self;
	}

	internal static std.nz* AddressOf(std.nz* _Val)
	{
		return _Val;
	}

	internal static std.kt* ToProfileIterator(std.oa* source, std.kt* target)
	{
		*(long*)target = *(long*)source;
		return target;
	}

	internal static std.nd* InitProfileConstIterator(std.nd* self, TMSProfile** _Parg, std._Container_base0* _Pvector)
	{
		*(long*)self = (long)_Parg;
		return self;
	}

	internal static std.kt* InitProfileIterator(std.kt* self, TMSProfile** _Parg, std._Container_base0* _Pvector)
	{
		*(long*)self = (long)_Parg;
		return self;
	}

	internal static std.ob* AddressOf(std.ob* _Val)
	{
		return _Val;
	}

	internal static KeyCollection.const_iterator* InitKeyCollectionIterator(KeyCollection.const_iterator* self, KeyCollection* Hash)
	{
		iqi((KeyCollection.iterator*)self, Hash);
		return self;
	}

	internal static KeyCollection.const_iterator* GetKeyCollectionIterator(KeyCollection* self, KeyCollection.const_iterator* iterator)
	{
		iqi((KeyCollection.iterator*)iterator, self);
		return iterator;
	}

	/// <summary>
	/// Only the node is stored; _Plist is ignored.
	/// </summary>
	internal static std.ColumnHeadBase* ResetColumnHeadBase(std.ColumnHeadBase* self, std.nh* _Pnode, std.ng* _Plist)
	{
		*(long*)self = (long)_Pnode;
		return self;
	}

	internal static std.ColumnRef* ResetColumnRef(std.ColumnRef* self, std.nh* _Pnode, std.ng* _Plist)
	{
		*(long*)self = (long)_Pnode;
		return self;
	}

	internal static std.ng* AddressOf(std.ng* _Val)
	{
		return _Val;
	}

	/// <summary>
	/// Reinterprets the object as its own allocator, with no offset.
	/// </summary>
	internal static std.ng* GetColumnAllocator(std.ColumnSource* self)
	{
		return (std.ng*)self;
	}

	internal static std.ContainerHead* GetContainerHead(std.oc* self)
	{
		return (std.ContainerHead*)self;
	}

	internal static std.ContainerHead* GetContainerHead(std.ProfileContainer* self)
	{
		return (std.ContainerHead*)self;
	}

	/// <summary>
	/// The count is the first 4 bytes of the collection read as an int. All four GetCount overloads
	/// read it this way.
	/// </summary>
	internal static int GetCount(KeyCollection* self)
	{
		return *(int*)self;
	}

	internal static int GetCount(RecordCollection* self)
	{
		return *(int*)self;
	}

	internal static int GetCount(ItemCollection* self)
	{
		return *(int*)self;
	}

	internal static int GetCount(ValueCollection* self)
	{
		return *(int*)self;
	}

	/// <summary>
	/// Pairs with PlacementNew and does nothing, since construction in place allocates nothing to
	/// release.
	/// </summary>
	internal static void @delete(void* memory, void* place, i.__clr_placement_new_t tag)
	{
	}

	/// <summary>
	/// No memory is obtained. size is ignored, and _Where, which the caller already holds, is
	/// returned so the object is built there.
	/// </summary>
	internal static void* PlacementNew(ulong size, void* _Where, i.__clr_placement_new_t tag)
	{
		return _Where;
	}

	internal static std.nl* Move(std.nl* _Arg)
	{
		return _Arg;
	}

	internal static std.nl* CopyAllocator(std.nl* self, std.nl* _Al)
	{
		return self;
	}

	internal static std.nl* GetAllocator(std.nm* self)
	{
		return (std.nl*)self;
	}

	internal static std.nl* GetAllocator(std.NativeBuffer* self)
	{
		return (std.nl*)self;
	}

	internal static ulong GetIntArrayByteSize(ulong _Count)
	{
		// Above this count, times 4 would overflow 64 bits, so the count is handed to ThrowLengthError first.
		if (_Count > 4611686018427387903L)
		{
			ThrowLengthError();
		}
		// For example, 10 ints need 40 bytes.
		return _Count * 4;
	}

	/// <summary>
	/// Same size rule as GetIntArrayByteSize, then the same split as AllocateCaseNodes: AllocateLarge from
	/// 4096 bytes up, new below, null for a count of zero.
	/// </summary>
	internal static int* AllocateInts(std.nl* self, ulong _Count)
	{
		if (_Count > 4611686018427387903L)
		{
			ThrowLengthError();
		}
		// A worked example: 1023 ints make 4092 bytes and go through new, while 1024 make 4096
		// bytes, which meets the threshold and goes to AllocateLarge.
		ulong byteCount = _Count * 4;
		void* memory = (void*)((byteCount >= 4096) ? AllocateLarge(byteCount) : ((byteCount != 0L) ? @new(byteCount) : null));
		return (int*)memory;
	}

	/// <summary>
	/// A stored address of zero skips the isq call; any nonzero address is passed on.
	/// </summary>
	internal static void ReleaseBuffer(std.ol* self)
	{
		ulong address = (ulong)(*(long*)self);
		if (address != 0L)
		{
			isq(address);
		}
	}

	/// <summary>
	/// Returns the raw int pointer held in the iterator.
	/// </summary>
	internal static int* UnwrapIterator(int** _It)
	{
		return *(int**)_It;
	}

	internal static int* LoadPointer(int** _Val)
	{
		return *(int**)_Val;
	}

	internal static void DestroyTidyGuard(std.om* self)
	{
	}

	/// <summary>
	/// Copies one int from value into _Ptr; the allocator argument is unused.
	/// </summary>
	internal static void ConstructInt(std.nl* __unnamed000, int* _Ptr, int* value)
	{
		*(int*)_Ptr = *(int*)value;
	}

	internal static int* Unfancy(int* _Ptr)
	{
		return _Ptr;
	}

	/// <summary>
	/// Passes the range ends and destination to irw, with the buffer reinterpreted as its
	/// allocator, and returns whatever irw returns.
	/// </summary>
	internal static int* CopyInts(std.NativeBuffer* self, int* _First, int* _Last, int* _Dest)
	{
		return irw(_First, _Last, _Dest, (std.nl*)self);
	}

	internal static int* IntIteratorDeref(std.pb* self)
	{
		return (int*)(*(long*)self);
	}

	internal static void CheckIntIteratorCompat(std.pb* self, std.pb* _Right)
	{
	}

	internal static bool IntIteratorEquals(std.pb* self, std.pb* _Right)
	{
		bool result = *(long*)self == *(long*)_Right;
		return result;
	}

	/// <summary>
	/// This is the inverse of IntIteratorEquals: true when the stored pointers differ and false
	/// when they match.
	/// </summary>
	internal static bool IntIteratorNotEquals(std.pb* self, std.pb* _Right)
	{
		bool result;
		if ((byte)(*(long*)self == *(long*)_Right ? 1 : 0) == 0)
		{
			result = true;
			return result;
		}
		result = false;
		return result;
	}

	/// <summary>
	/// Steps one int, which is 4 bytes, so a pointer at byte 40 moves to byte 44.
	/// </summary>
	internal static std.pb* IntIteratorIncrement(std.pb* self)
	{
		*(long*)self += 4L;
		return self;
	}

	/// <summary>
	/// Copies the 8-byte pointer at the start of the buffer into the iterator.
	/// </summary>
	internal static std.pc* ToIntIterator(std.NativeBuffer* source, std.pc* target)
	{
		*(long*)target = *(long*)source;
		return target;
	}

	internal static std.pb* InitIntConstIterator(std.pb* self, int* _Parg, std._Container_base0* _Pvector)
	{
		*(long*)self = (long)_Parg;
		return self;
	}

	internal static std.pc* InitIntIterator(std.pc* self, int* _Parg, std._Container_base0* _Pvector)
	{
		*(long*)self = (long)_Parg;
		return self;
	}

	internal static std.nr* AddressOf(std.nr* _Val)
	{
		return _Val;
	}

	/// <summary>
	/// The body is empty, since ints need no teardown.
	/// </summary>
	internal static void DestroyIntRange(int* _First, int* _Last, std.nl* _Al)
	{
	}

	internal static void DestroyIntRange(std.NativeBuffer* self, int* _First, int* _Last)
	{
	}

	internal static std.nl* GetStoredAllocator(std.nm* self)
	{
		return (std.nl*)self;
	}

	internal static std.nl* GetStoredAllocator(std.NativeBuffer* self)
	{
		return (std.nl*)self;
	}

	/// <summary>
	/// Hands the buffer object itself to isq; no stored address is read or tested first.
	/// </summary>
	internal static void FreeBuffer(std.NativeBuffer* self)
	{
		isq(self);
	}

	/// <summary>
	/// Returns 1 or 0 rather than bool, so callers that test for nonzero keep working; the answer
	/// comes only from IsNumber.
	/// </summary>
	internal static int IsNumString(sbyte* num_string)
	{
		return IsNumber(num_string) ? 1 : 0;
	}

	/// <summary>
	/// True when nga reports a nonzero result for the text, or failing that when IsNumber accepts it;
	/// IsNumber is not consulted once nga is nonzero.
	/// </summary>
	internal static bool HasEquationOrNumber(sbyte* Equation)
	{
		bool hasEquation = nga(Equation) != 0;
		return hasEquation || IsNumber(Equation);
	}

	/// <summary>
	/// Only the nga test; text that IsNumber alone would accept as a number gives false here.
	/// </summary>
	internal static bool HasEquation(sbyte* Equation)
	{
		return nga(Equation) != 0;
	}
}
