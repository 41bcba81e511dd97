/*
 * Small native-layout helpers used across Module1: sized array allocators, matching deallocators,
 * null-tolerant case-insensitive string checks, first-field iterator comparisons, and range or
 * bit-mask tests on years, content types and open modes. The allocators share a pattern. Each
 * rejects counts whose byte total would overflow 64 bits, sends blocks of 4096 bytes or more to
 * AllocateLarge and smaller ones to new, and returns null for a zero count. The DeallocateX
 * helpers hand delete the same element size their allocator multiplied by. Iterator and container
 * helpers reinterpret the pointer they are given and read or write its leading int or 8-byte
 * field, so the types involved must keep that field first.
 */
using System;
using System.Runtime.InteropServices;

internal partial class Module1
{
	/// <summary>
	/// Only the first int of each iterator is compared, so two iterators whose leading values match
	/// are treated as equal whatever their other fields hold.
	/// </summary>
	[return: MarshalAs(UnmanagedType.U1)]
	internal static unsafe bool HashIteratorsDiffer(hash_iterator *left, hash_iterator *right)
	{
		int result;
		if (*(int *)(nint)left == *(int *)(nint)right)
		{
			result = 0;
		}
		else
		{
			result = 1;
		}
		return (byte)result != 0;
	}

	/// <summary>
	/// The const iterator is initialized through itl by reinterpreting it as the mutable iterator
	/// type. AttachConstIteratorToHash makes the same call with its parameters in the other order.
	/// Both return the iterator they were given so calls can be chained.
	/// </summary>
	internal static unsafe KeyValueCollection.const_iterator *InitConstIteratorFromHash(KeyValueCollection.const_iterator *iterator, KeyValueCollection *Hash)
	{
		itl((KeyValueCollection.iterator *)(nint)iterator, Hash);
		return iterator;
	}

	internal static unsafe KeyValueCollection.const_iterator *AttachConstIteratorToHash(KeyValueCollection *hash, KeyValueCollection.const_iterator *iterator)
	{
		itl((KeyValueCollection.iterator *)(nint)iterator, hash);
		return iterator;
	}

	/// <summary>
	/// its receives the case list viewed as a KeyValueCollection, so the list's layout must begin
	/// with one.
	/// </summary>
	internal static unsafe TCaseManager.TCaseList *InitCaseList(TCaseManager.TCaseList *list)
	{
		its((KeyValueCollection *)(nint)list);
		return list;
	}

	internal static unsafe std.pe *PassThroughAllocator(std.pe *allocator)
	{
		return allocator;
	}

	internal static ulong ByteSizeOf24Entries(ulong _Count)
	{
		// The limit is the largest count whose product with 24 still fits in a ulong:
		// 768614336404564650 × 24 = 18446744073709551600, just under the maximum
		// 18446744073709551615. Larger counts reach ThrowLengthError before the multiplication can
		// wrap.
		if (_Count > 768614336404564650L)
		{
			ThrowLengthError();
		}
		return _Count * 24;
	}

	/// <summary>
	/// Requests of 4096 bytes or more go through AllocateLarge, smaller ones through plain new, and a zero
	/// count yields null without allocating. Example: 100 entries make 2400 bytes and take the new
	/// path, while 200 entries make 4800 bytes and take the AllocateLarge path.
	/// </summary>
	internal static unsafe std.ph *AllocateEntries24(std.pe *allocator, ulong _Count)
	{
		// This is the same overflow limit as ByteSizeOf24Entries, so the multiplication below
		// cannot wrap.
		if (_Count > 768614336404564650L)
		{
			ThrowLengthError();
		}
		ulong byteCount = _Count * 24;
		void* result;
		if (byteCount >= 4096)
		{
			result = AllocateLarge(byteCount);
		}
		else if (byteCount != 0)
		{
			result = @new(byteCount);
		}
		else
		{
			result = null;
		}
		return (std.ph *)(nint)result;
	}

	internal static unsafe void *AsVoidPointer(std.ph **_It)
	{
		return _It;
	}

	internal static unsafe std.ph **ForwardPointerValue(std.ph **_Val)
	{
		return _Val;
	}

	internal static unsafe std.ph **ForwardPointerArg(std.ph **_Arg)
	{
		return _Arg;
	}

	internal static unsafe void CopyPointerValue(std.ph **_Obj, std.ph **source)
	{
		*_Obj = *source;
	}

	internal static unsafe std.pe *CastToAllocator(std.pg *source)
	{
		return (std.pe *)(nint)source;
	}

	internal static unsafe std.pe *CastToAllocatorFromBuffer(std.pi *buffer)
	{
		return (std.pe *)(nint)buffer;
	}

	internal static unsafe void ReleaseNothingInt(std.pe *allocator, int *_Ptr)
	{
	}

	/// <summary>
	/// The size handed to delete is one 24-byte element, matching the element size
	/// AllocateEntries24 multiplies by. DeallocateEntryCopy below does the same.
	/// </summary>
	internal static unsafe void DeallocateEntry(std.pe *_Al, std.ph *_Ptr)
	{
		delete(_Ptr, 24uL);
	}

	internal static unsafe void NoOpPointerRelease(std.ph **_Obj)
	{
	}

	internal static unsafe void DeallocateEntryCopy(std.pe *_Al, std.ph *_Ptr)
	{
		delete(_Ptr, 24uL);
	}

	internal static unsafe void DestroyAndFreeBuffer(std.pi *buffer)
	{
		// The buffer's first field holds a pointer to a 24-byte block. iun is called with the
		// buffer as its allocator and with that pointer while the block is still allocated, and
		// only then is the block deleted.
		std.ph *first = *(std.ph **)buffer;
		iun((std.pe *)(nint)buffer, first);
		delete(first, 24uL);
	}

	internal static unsafe void FreeBuffer(std.pi *buffer)
	{
		// FreeBuffer and FreeOrderedIdList both funnel into DestroyAndFreeBuffer, so an ordered ID
		// list must share that buffer's leading pointer layout.
		DestroyAndFreeBuffer(buffer);
	}

	internal static unsafe void FreeOrderedIdList(TCaseManager.TOrderedIDList *list)
	{
		DestroyAndFreeBuffer((std.pi *)(nint)list);
	}

	internal static unsafe uint HashIntKey(simple_int_hash *hash, int Key)
	{
		// The shifts are arithmetic on a signed int. Key 8192 gives 1 + 64 + 32768 = 32833. Key -1
		// gives -1 + -1 + -4 = -6, which becomes 4294967290 after the cast to uint.
		return (uint)((Key >> 13) + (Key >> 7) + Key * 4);
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static unsafe bool IntPointersEqual(std.pk *comparer, int *_Left, int *_Right)
	{
		// Compares the ints pointed to, not the addresses.
		return (byte)((*_Left == *_Right) ? 1 : 0) != 0;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static unsafe bool IsSpecialSectionName(sbyte *SectionID)
	{
		int result = 0;
		if (SectionID != null)
		{
			// A null SectionID returns false before _stricmp is reached. Otherwise the name
			// matches when it equals hpo or hpp ignoring case.
			if (_stricmp(hpo, SectionID) == 0 || _stricmp(hpp, SectionID) == 0)
			{
				result = 1;
			}
		}
		return (byte)result != 0;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static unsafe bool IsKnownSectionName(sbyte *SectionID)
	{
		if (SectionID == null)
		{
			return false;
		}
		// Accepts exactly the names accepted by MatchesFirstSectionId, MatchesSecondSectionId and
		// MatchesThirdSectionId combined, tested here in the order hpq, hps, hpr.
		return _stricmp(hpq, SectionID) == 0 || _stricmp(hps, SectionID) == 0 || _stricmp(hpr, SectionID) == 0;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static unsafe bool MatchesFirstSectionId(sbyte *SectionID)
	{
		int result;
		// Each Matches method applies the same null guard as IsKnownSectionName and tests a single
		// name: hpq here, hpr and hps in the next two.
		if (SectionID != null && _stricmp(hpq, SectionID) == 0)
		{
			result = 1;
		}
		else
		{
			result = 0;
		}
		return (byte)result != 0;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static unsafe bool MatchesSecondSectionId(sbyte *SectionID)
	{
		int result;
		if (SectionID != null && _stricmp(hpr, SectionID) == 0)
		{
			result = 1;
		}
		else
		{
			result = 0;
		}
		return (byte)result != 0;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static unsafe bool MatchesThirdSectionId(sbyte *SectionID)
	{
		int result;
		if (SectionID != null && _stricmp(hps, SectionID) == 0)
		{
			result = 1;
		}
		else
		{
			result = 0;
		}
		return (byte)result != 0;
	}

	internal static unsafe std.pl *ForwardPlPointer(std.pl *_Val)
	{
		return _Val;
	}

	internal static unsafe std.pl *CastToPlPointer(std.pm *source)
	{
		return (std.pl *)(nint)source;
	}

	internal static unsafe int ReadIntValue(NameCollection *collection)
	{
		// Reads the collection's leading int.
		return *(int *)(nint)collection;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static unsafe bool CaseIteratorsDiffer(TCase.iterator *left, TCase.iterator *right)
	{
		// The case iterators are reinterpreted as hash iterators, so they differ exactly when
		// their first ints differ.
		return (byte)((!HashIteratorsEqual((hash_iterator*)left, (hash_iterator*)right)) ? 1 : 0) != 0;
	}

	internal static unsafe TCase.iterator *InitCaseIterator(TCase *caseItem, TCase.iterator *iterator)
	{
		// nis initializes the iterator in place, and the same pointer is returned for chaining.
		nis(iterator);
		return iterator;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static unsafe bool HashIteratorsEqual(hash_iterator *left, hash_iterator *right)
	{
		return (byte)((*(int *)(nint)left == *(int *)(nint)right) ? 1 : 0) != 0;
	}

	internal static unsafe void NoOpAssign(std.po *target, std.po *_Right)
	{
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static unsafe bool PointersEqual(std.po *left, std.po *_Right)
	{
		// Equality is decided by the first 8 bytes of each object only.
		return (byte)((*(long *)(nint)left == *(long *)(nint)_Right) ? 1 : 0) != 0;
	}

	internal static unsafe void SetEntryFlag(TCase.TEntry *entry, [MarshalAs(UnmanagedType.U1)] bool NewValue)
	{
		*(bool *)entry = NewValue;
	}

	/// <summary>
	/// Handles null on either side. A null string against a non-null one returns the first
	/// character of the non-null one, negated when left is the null one, so null sorts equal to an
	/// empty string and before any non-empty string. Otherwise it compares without regard to case.
	/// </summary>
	internal static unsafe int CompareStringsNullSafe(sbyte *left, sbyte *right)
	{
		// Because characters are signed, the sign of the result depends on the first byte. Left
		// null against right "x" returns -120. Against a right string starting with byte 0xC4,
		// *right is -60, so the result is +60 and null sorts after that string.
		if (left == null)
		{
			if (right == null)
			{
				return 0;
			}
			return -*right;
		}
		if (right == null)
		{
			return *left;
		}
		return _stricmp(left, right);
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static unsafe bool StringPointersEqual(pr *comparer, sbyte **left, sbyte **right)
	{
		// Applies the same null rules as CompareStringsNullSafe, reduced to equality. Two nulls
		// are equal, and null is equal to an empty string but not to a non-empty one. left and
		// right themselves are dereferenced unconditionally.
		sbyte* rightStr = *right;
		sbyte* leftStr = *left;
		int comparison;
		if (leftStr == null)
		{
			if (rightStr == null)
			{
				return true;
			}
			comparison = *rightStr;
		}
		else if (rightStr == null)
		{
			comparison = *leftStr;
		}
		else
		{
			comparison = _stricmp(leftStr, rightStr);
		}
		return comparison == 0;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static unsafe bool IsValidNameBuffer(sbyte *Buffer)
	{
		// Uses the same IdentifierPunctuation set that IsIdentifierChar accepts alongside letters
		// and digits.
		return IsValidName(Buffer, IdentifierPunctuation);
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static unsafe bool IsIdentifierChar(sbyte c)
	{
		int result = 0;
		// The zero check matters because strchr treats the terminating NUL as part of the string.
		// Searching for 0 would succeed and make NUL count as an identifier character.
		if (c != 0)
		{
			// Casting to byte keeps the value passed to isalnum within 0..255. Negative values
			// other than EOF are undefined for isalnum.
			if (isalnum((byte)c) != 0 || strchr(IdentifierPunctuation, c) != null)
			{
				result = 1;
			}
		}
		return (byte)result != 0;
	}

	internal static unsafe std.MilestoneIterator *CopyPointerTo(std.ps *source, std.MilestoneIterator *target)
	{
		*(long *)(nint)target = *(long *)(nint)source;
		return target;
	}

	internal static unsafe std.ProfileRef *InitMilestoneIterator(std.ProfileRef *reference, TMilestone *_Parg, std._Container_base0 *_Pvector)
	{
		*(TMilestone **)reference = _Parg;
		return reference;
	}

	internal static unsafe std.MilestoneIterator *InitMilestoneReference(std.MilestoneIterator *iterator, TMilestone *milestone, std._Container_base0 *container)
	{
		*(TMilestone **)iterator = milestone;
		return iterator;
	}

	internal static unsafe std.pt *ForwardPtPointer(std.pt *_Val)
	{
		return _Val;
	}

	internal static unsafe void ApplyFirstSearchMode(TModelProperties *properties)
	{
		SetSearchMode(properties, TICEInflator.TSearchMode.smCorrelation);
	}

	internal static unsafe void ApplySecondSearchMode(TModelProperties *properties)
	{
		SetSearchMode(properties, TICEInflator.TSearchMode.smDoubleQuick);
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool _IsValidACEYear(int Year)
	{
		// The unsigned subtraction checks both bounds in one comparison, so valid years are 1940
		// through 2150. 2150 gives 210 and passes. 2151 gives 211 and fails. 1939 gives -1, read
		// as 4294967295, and fails.
		int outOfRange = (((uint)(Year - 1940) > 210u) ? 1 : 0);
		return (byte)((byte)outOfRange == 0 ? 1 : 0) != 0;
	}

	internal static unsafe void SetColumnTitleIfUnset(TColumn *column, sbyte *TitleStr)
	{
		// A column that already has a title keeps it, and TitleStr is ignored.
		if (!HasColumnTitle(column))
		{
			SetColumnTitle(column, TitleStr);
		}
	}

	internal static TColumn.TContent MaskContentLowBits(TColumn.TContent Type)
	{
		// 4080 is 0xFF0 and keeps bits 4 to 11. For example 0x1234 becomes 0x230.
		return Type & (TColumn.TContent)4080;
	}

	internal static TColumn.TContent MaskContentHighBits(TColumn.TContent Type)
	{
		// 28672 is 0x7000 and keeps bits 12 to 14, so 0x1234 becomes 0x1000. The two masks do not
		// overlap, and bits 0 to 3 and bits 15 and up pass neither.
		return Type & (TColumn.TContent)28672;
	}

	internal static unsafe TRiskParameter.TPreset GetRiskPresetOrDefault(TRiskSpecification *specification)
	{
		// GetRiskParameterPreset is asked only once HasRiskParameter confirms a place parameter
		// exists. Otherwise the result falls back to kpSummer.
		if (HasRiskParameter(specification, TRiskParameter.TKindOf.kldPlace))
		{
			return GetRiskParameterPreset(specification, TRiskParameter.TKindOf.kldPlace);
		}
		return TRiskParameter.TPreset.kpSummer;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static unsafe bool _StrEmpty(sbyte *Str)
	{
		// The pointer is tested before it is dereferenced. A null pointer and a string whose first
		// character is 0 both count as empty.
		int empty = ((((nint)Str != 0 && *Str != 0) ? 1 : 0) == 0) ? 1 : 0;
		return (byte)((byte)empty != 0 ? 1 : 0) != 0;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static unsafe bool HasSpecialRiskPreset(TRiskSpecification *specification)
	{
		int result = 0;
		if (HasRiskParameter(specification, TRiskParameter.TKindOf.kldCorrMatrix))
		{
			// && binds tighter than ||, so this reads as "preset is kpCustom, or the nkz value
			// differs both from hqi and from 0.0". nkz may be evaluated twice.
			if (GetRiskParameterPreset(specification, TRiskParameter.TKindOf.kldCorrMatrix) == TRiskParameter.TPreset.kpCustom || nkz(specification, TRiskParameter.TKindOf.kldCorrMatrix) != hqi && nkz(specification, TRiskParameter.TKindOf.kldCorrMatrix) != 0.0)
			{
				result = 1;
			}
		}
		return (byte)result != 0;
	}

	internal static unsafe long GetCurrentTime64(long *_Time)
	{
		// _time64 returns the current time as seconds since 1970 UTC and also stores it through
		// _Time when that pointer is non-null.
		return _time64(_Time);
	}

	internal static unsafe TCompatibilityError *GetCompatibilityErrorSlot(std.px *iterator)
	{
		// The iterator holds a node pointer. The compatibility error sits 32 bytes into that node.
		return (TCompatibilityError *)(*(byte **)iterator + 32);
	}

	internal static unsafe std.px *CopyIteratorPointer(std.ProfileContainer *container, std.px *iterator)
	{
		*(long *)(nint)iterator = *(long *)(nint)container;
		return iterator;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static unsafe bool IteratorsEqual(std.px *left, std.px *_Right)
	{
		// Both comparisons look only at the 8-byte node pointer, and IteratorsNotEqual is their
		// exact negation.
		return (byte)((*(long *)(nint)left == *(long *)(nint)_Right) ? 1 : 0) != 0;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static unsafe bool IteratorsNotEqual(std.px *left, std.px *_Right)
	{
		return (byte)((*(long *)(nint)left == *(long *)(nint)_Right) ? 0 : 1) != 0;
	}

	internal static unsafe std.px *NormalizeIterator(std.px *iterator)
	{
		// jci works on the same memory viewed as std.py, so both iterator types must share the
		// leading node pointer.
		jci((std.py *)(nint)iterator);
		return iterator;
	}

	internal static unsafe std.ContainerBase2 *ForwardNnPointer(std.ContainerBase2 *_Val)
	{
		return _Val;
	}

	internal static unsafe std.ContainerBase2 *CastToNnPointer(std.ProfileContainer *container)
	{
		return (std.ContainerBase2 *)(nint)container;
	}

	internal static unsafe std.py *InitListNode(std.py *iterator, std.nu *_Pnode, std.ContainerBase2 *_Plist)
	{
		*(std.nu **)iterator = _Pnode;
		return iterator;
	}

	internal static unsafe std.px *InitListIterator(std.px *iterator, std.nu *node, std.ContainerBase2 *list)
	{
		*(std.nu **)iterator = node;
		return iterator;
	}

	internal static unsafe TReference.TTypeEnum GetReferenceType(TReference *reference)
	{
		// The leading int is cast to TTypeEnum with no range check, so unknown values pass through
		// unchanged.
		return (TReference.TTypeEnum)(*(int *)(nint)reference);
	}

	internal static unsafe std.na *CastToNaPointer(std.np *source)
	{
		return (std.na *)(nint)source;
	}

	internal static unsafe std.na *CastMqToNaPointer(std.InflationTableVec *vector)
	{
		return (std.na *)(nint)vector;
	}

	internal static ulong ByteSizeOfInflationTable(ulong _Count)
	{
		// 256204778801521550 × 72 = 18446744073709551600, the largest product that fits in a
		// ulong.
		if (_Count > 256204778801521550L)
		{
			ThrowLengthError();
		}
		return _Count * 72;
	}

	/// <summary>
	/// With 72-byte tables, 56 tables make 4032 bytes and go through new, while 57 make 4104 bytes
	/// and go through AllocateLarge. Zero returns null.
	/// </summary>
	internal static unsafe TConfiguration.TInflationTable *AllocateInflationTable(std.na *allocator, ulong _Count)
	{
		if (_Count > 256204778801521550L)
		{
			ThrowLengthError();
		}
		ulong byteCount = _Count * 72;
		void* result;
		if (byteCount >= 4096)
		{
			result = AllocateLarge(byteCount);
		}
		else if (byteCount != 0)
		{
			result = @new(byteCount);
		}
		else
		{
			result = null;
		}
		return (TConfiguration.TInflationTable *)(nint)result;
	}

	internal static unsafe TConfiguration.TInflationTable *DereferenceInflationTableIterator(TConfiguration.TInflationTable **_It)
	{
		return *_It;
	}

	internal static unsafe void *AsVoidInflationPointer(TConfiguration.TInflationTable *_It)
	{
		return _It;
	}

	internal static unsafe void ConstructInflationTableAt(std.na *allocator, TConfiguration.TInflationTable *_Ptr, TConfiguration.TInflationTable *source)
	{
		// jhg constructs the table at _Ptr from source. The allocator is not consulted.
		jhg(_Ptr, source);
	}

	internal static unsafe TConfiguration.TInflationTable *ForwardInflationTablePointer(TConfiguration.TInflationTable *_Arg)
	{
		return _Arg;
	}

	internal static unsafe TConfiguration.TInflationTable *CopyInflationTableRange(std.InflationTableVec *vector, TConfiguration.TInflationTable *_First, TConfiguration.TInflationTable *_Last, TConfiguration.TInflationTable *_Dest)
	{
		// The vector itself is passed to jhl as the allocator, and jhl's return value is passed
		// back unchanged.
		return jhl(_First, _Last, _Dest, (std.na *)(nint)vector);
	}

	internal static unsafe void DestroyInflationTable(std.na *allocator, TConfiguration.TInflationTable *_Ptr)
	{
		// Runs jho on the table in place. The memory is not freed here.
		jho(_Ptr, 0u);
	}

	internal static unsafe TConfiguration.TInflationTable *ForwardInflationTableHandle(TConfiguration.TInflationTable *_Ptr)
	{
		return _Ptr;
	}

	internal static unsafe std.na *CastNpToNaPointer(std.np *source)
	{
		return (std.na *)(nint)source;
	}

	internal static unsafe std.na *CastMqToNaHandle(std.InflationTableVec *vector)
	{
		return (std.na *)(nint)vector;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool _IsValidYear(int Year)
	{
		// Valid years are 1910 through 2999. 2999 gives 1089 and passes, 3000 gives 1090 and
		// fails, and 1909 wraps to a huge unsigned value and fails.
		int inRange = (((uint)(Year - 1910) <= 1089) ? 1 : 0);
		return (byte)inRange != 0;
	}

	internal static unsafe std.NodeHeadPointer *ForwardEfPointer(std.NodeHeadPointer *_Val)
	{
		return _Val;
	}

	internal static unsafe void NoOpEhSwap(std.NodePointer *_Left, std.NodePointer *_Right)
	{
	}

	internal static unsafe void NoOpContainerBaseSwap(std._Container_base0 *left, std._Container_base0 *right)
	{
	}

	internal static unsafe int ReadHashSize(KeyValueCollection *hash)
	{
		// The hash's leading int is read.
		return *(int *)(nint)hash;
	}

	internal static unsafe TItem *ReadKjTarget(RawRecordAq *record)
	{
		return *(TItem **)record;
	}

	internal static unsafe sbyte *ForwardSbytePointer(sbyte *_Val)
	{
		return _Val;
	}

	internal static unsafe int ReadMetaOrZero(int *_Meta)
	{
		int meta = *_Meta;
		int result;
		// Only -1 is mapped to 0. Every other value, including other negatives, is returned as is.
		if (meta == -1)
		{
			result = 0;
		}
		else
		{
			result = meta;
		}
		return result;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static unsafe bool CharsEqual(sbyte *_Left, sbyte *_Right)
	{
		return (byte)((*_Left == *_Right) ? 1 : 0) != 0;
	}

	internal static int ComputeOpenModeFlags(int _Mode)
	{
		// Examples traced: mode 0 gives 4|2 = 6. Mode 1 gives 0|2 = 2. Mode 3 gives 0. Mode 0xD
		// (bits 1, 4, 8) gives 2|8|0x10 = 0x1A.
		int flags = 0;
		int initial;
		if ((_Mode & 1) != 0)
		{
			initial = flags;
		}
		else
		{
			initial = 4;
		}
		flags = initial;
		if ((_Mode & 2) == 0)
		{
			flags |= 2;
		}
		if ((_Mode & 8) != 0)
		{
			flags |= 8;
		}
		if ((_Mode & 4) != 0)
		{
			flags |= 0x10;
		}
		return flags;
	}

	internal static unsafe sbyte **MaxStringPointer(sbyte **_Left, sbyte **_Right)
	{
		sbyte **result;
		// This compares the addresses held, not the string contents, and a tie returns _Left. The
		// slot itself is returned so the caller can write through it.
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

	internal static unsafe std.qc *ForwardQcPointer(std.qc *_Val)
	{
		return _Val;
	}

	internal static unsafe sbyte *ForwardCharPointer(sbyte *_Val)
	{
		return _Val;
	}

	internal static unsafe std.ContainerBase2 *ForwardNnHandle(std.ContainerBase2 *_Val)
	{
		return _Val;
	}

	internal static unsafe std.ContainerBase2 *CastMnToNnPointer(std.ProfileContainer *container)
	{
		return (std.ContainerBase2 *)(nint)container;
	}

	internal static unsafe void NoOpStringRangeRelease(sbyte **_First, sbyte **_Last)
	{
	}

	internal static unsafe sbyte *ReadStringIterator(sbyte **_It)
	{
		return *_It;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static bool IsSpecialAttribute(int AttrID)
	{
		// Only attribute 89 counts as special.
		return (byte)((AttrID == 89) ? 1 : 0) != 0;
	}

	internal static unsafe std.NodeHeadPointer *ForwardEfHandle(std.NodeHeadPointer *_Val)
	{
		return _Val;
	}

	internal static unsafe void NoOpEhExchange(std.NodePointer *_Left, std.NodePointer *_Right)
	{
	}

	internal static unsafe void AssignFromOther(std.NodeHeadPointer *target, std.NodeHeadPointer *_Right, std._Equal_allocators equalAllocators)
	{
		// Runs hsm on the target and then jvq from _Right with no self-assignment check, unlike
		// AssignIfDifferent.
		hsm(target);
		jvq(target, _Right);
	}

	internal static unsafe std.NodeHeadPointer *AssignIfDifferent(std.NodeHeadPointer *target, std.NodeHeadPointer *_Right)
	{
		// Skipping equal addresses keeps hsm from running on the very object jvq would then read
		// from.
		if ((nint)target != (nint)_Right)
		{
			hsm(target);
			jvq(target, _Right);
		}
		return target;
	}

	internal static unsafe std.qq *ForwardQqPointer(std.qq *_Arg)
	{
		return _Arg;
	}

	internal static unsafe std.qr *ForwardQrPointer(std.qr *allocator)
	{
		return allocator;
	}

	internal static ulong ByteSizeOfNodeArray(ulong _Count)
	{
		// 461168601842738790 × 40 = 18446744073709551600 fits in a ulong.
		if (_Count > 461168601842738790L)
		{
			ThrowLengthError();
		}
		return _Count * 40;
	}

	/// <summary>
	/// With 40-byte nodes, 102 nodes make 4080 bytes and go through new, while 103 make 4120 bytes
	/// and go through AllocateLarge.
	/// </summary>
	internal static unsafe std.nh *AllocateNodeArray(std.qr *allocator, ulong _Count)
	{
		if (_Count > 461168601842738790L)
		{
			ThrowLengthError();
		}
		ulong byteCount = _Count * 40;
		void* result;
		if (byteCount >= 4096)
		{
			result = AllocateLarge(byteCount);
		}
		else if (byteCount != 0)
		{
			result = @new(byteCount);
		}
		else
		{
			result = null;
		}
		return (std.nh *)(nint)result;
	}

	internal static unsafe void *AsVoidNodeIterator(std.nh **_It)
	{
		return _It;
	}

	internal static unsafe std.nh **ForwardNodeIterator(std.nh **_Val)
	{
		return _Val;
	}

	internal static unsafe std.nh **ForwardNodeIteratorArg(std.nh **_Arg)
	{
		return _Arg;
	}

	internal static unsafe void CopyNodeIterator(std.nh **_Obj, std.nh **source)
	{
		*_Obj = *source;
	}

	/// <summary>
	/// The list is viewed as an allocator for jlw, and the pointer jlw returns is stored in the
	/// list's first 8 bytes.
	/// </summary>
	internal static unsafe void InitNodeListHead(std.ColumnSource *list)
	{
		*(long *)list = (long)jlw((std.qr *)(nint)list);
	}

	internal static unsafe std.ng *ForwardNgPointer(std.ng *_Val)
	{
		return _Val;
	}

	internal static unsafe std.ng *CastMtToNgPointer(std.ColumnSource *list)
	{
		return (std.ng *)(nint)list;
	}

	internal static unsafe void NoOpNodeRelease(std.qr *allocator, std.ColumnIteratorBase *_Ptr)
	{
	}

	internal static unsafe void DeallocateNode(std.qr *_Al, std.nh *_Ptr)
	{
		// 40 bytes matches the node size AllocateNodeArray multiplies by. DeallocateNodeCopy does
		// the same.
		delete(_Ptr, 40uL);
	}

	internal static unsafe std.nh *ExchangeNodePointer(std.nh **_Val, std.nh **_New_val)
	{
		// The old pointer is read before the overwrite so it can be returned to the caller.
		std.nh *old = *_Val;
		*_Val = *_New_val;
		return old;
	}

	internal static unsafe void NoOpNodeIteratorRelease(std.nh **_Obj)
	{
	}

	internal static unsafe void DeallocateNodeCopy(std.qr *_Al, std.nh *_Ptr)
	{
		delete(_Ptr, 40uL);
	}

	internal static unsafe std.qr *CastQsToQrPointer(std.qs *source)
	{
		return (std.qr *)(nint)source;
	}

	internal static unsafe std.qr *CastMtToQrPointer(std.ColumnSource *list)
	{
		return (std.qr *)(nint)list;
	}

	internal static unsafe void ClearListHead(std.ColumnSource *list)
	{
		// jmj receives the same list as both list and allocator. ClearQuList and ClearTokenRefList
		// apply it to other list types that share this layout.
		jmj((std.ng *)(nint)list, (std.qr *)(nint)list);
	}

	internal static unsafe void ClearQuList(std.qu *list)
	{
		jmj((std.ng *)(nint)list, (std.qr *)(nint)list);
	}

	internal static unsafe void ClearTokenRefList(EQ_TOKEN.TTokenRefList *list)
	{
		jmj((std.ng *)(nint)list, (std.qr *)(nint)list);
	}

	internal static unsafe std.qw *ForwardQwPointer(std.qw *_Arg)
	{
		return _Arg;
	}

	internal static unsafe std.qx *ForwardQxPointer(std.qx *allocator)
	{
		return allocator;
	}

	internal static ulong ByteSizeOfRbArray(ulong _Count)
	{
		// 177372539170284150 × 104 = 18446744073709551600 fits in a ulong.
		if (_Count > 177372539170284150L)
		{
			ThrowLengthError();
		}
		return _Count * 104;
	}

	/// <summary>
	/// With 104-byte elements, 39 make 4056 bytes and go through new, while 40 make 4160 bytes and
	/// go through AllocateLarge.
	/// </summary>
	internal static unsafe std.rb *AllocateRbArray(std.qx *allocator, ulong _Count)
	{
		if (_Count > 177372539170284150L)
		{
			ThrowLengthError();
		}
		ulong byteCount = _Count * 104;
		void* result;
		if (byteCount >= 4096)
		{
			result = AllocateLarge(byteCount);
		}
		else if (byteCount != 0)
		{
			result = @new(byteCount);
		}
		else
		{
			result = null;
		}
		return (std.rb *)(nint)result;
	}

	internal static unsafe void *AsVoidRbIterator(std.rb **_It)
	{
		return _It;
	}

	internal static unsafe std.rb **ForwardRbIterator(std.rb **_Val)
	{
		return _Val;
	}

	internal static unsafe std.rb **ForwardRbIteratorArg(std.rb **_Arg)
	{
		return _Arg;
	}

	internal static unsafe void CopyRbIterator(std.rb **_Obj, std.rb **source)
	{
		*_Obj = *source;
	}

	/// <summary>
	/// Same pattern as InitNodeListHead, with jna producing the pointer stored first.
	/// </summary>
	internal static unsafe void InitRcListHead(std.rc *list)
	{
		*(long *)list = (long)jna((std.qx *)(nint)list);
	}

	internal static unsafe std.qy *ForwardQyPointer(std.qy *_Val)
	{
		return _Val;
	}

	internal static unsafe std.qy *CastRcToQyPointer(std.rc *list)
	{
		return (std.qy *)(nint)list;
	}

	internal static unsafe void ReleaseRgBlock(std.qx *allocator, std.rg *_Ptr)
	{
		jnk(_Ptr, 0u);
	}

	internal static unsafe std.rg *ForwardRgPointer(std.rg *_Val)
	{
		return _Val;
	}

	internal static unsafe std.rb *ExchangeRbPointer(std.rb **_Val, std.rb **_New_val)
	{
		std.rb *old = *_Val;
		*_Val = *_New_val;
		return old;
	}

	internal static unsafe void NoOpRbRelease(std.rb **_Obj)
	{
	}

	internal static unsafe void DeallocateRb(std.qx *_Al, std.rb *_Ptr)
	{
		// 104 bytes matches AllocateRbArray's element size.
		delete(_Ptr, 104uL);
	}

	internal static unsafe std.qx *CastQzToQxPointer(std.qz *source)
	{
		return (std.qx *)(nint)source;
	}

	internal static unsafe std.qx *CastRcToQxPointer(std.rc *list)
	{
		return (std.qx *)(nint)list;
	}

	internal static unsafe void ClearRcList(std.rc *list)
	{
		// jnt receives the list as both list and allocator. ClearRdList and ClearMsTokenRefList
		// reuse it for lists with the same layout.
		jnt((std.qy *)(nint)list, (std.qx *)(nint)list);
	}

	internal static unsafe void ClearRdList(std.rd *list)
	{
		jnt((std.qy *)(nint)list, (std.qx *)(nint)list);
	}

	internal static unsafe void ClearMsTokenRefList(EQ_TOKEN.TMSTokenRefList *list)
	{
		jnt((std.qy *)(nint)list, (std.qx *)(nint)list);
	}

	internal static unsafe TColumnManager.TList *ClearColumnList(TColumnManager.TList *list)
	{
		// The list is cleared through jof as a KeyCollection and returned for chaining.
		jof((KeyCollection *)(nint)list);
		return list;
	}

	internal static unsafe TColumnManager.nocase_compare *ForwardNocaseCompare(TColumnManager.nocase_compare *_Arg)
	{
		return _Arg;
	}

	internal static unsafe std.rk *ForwardRkPointer(std.rk *allocator)
	{
		return allocator;
	}

	internal static unsafe std.ro *AllocateRoArray(std.rk *allocator, ulong _Count)
	{
		// Uses the same 72-byte element size and overflow limit as AllocateInflationTable.
		if (_Count > 256204778801521550L)
		{
			ThrowLengthError();
		}
		ulong byteCount = _Count * 72;
		void* result;
		if (byteCount >= 4096)
		{
			result = AllocateLarge(byteCount);
		}
		else if (byteCount != 0)
		{
			result = @new(byteCount);
		}
		else
		{
			result = null;
		}
		return (std.ro *)(nint)result;
	}

	internal static unsafe void *AsVoidRoIterator(std.ro **_It)
	{
		return _It;
	}

	internal static unsafe std.ro **ForwardRoIterator(std.ro **_Val)
	{
		return _Val;
	}

	internal static unsafe std.ro **ForwardRoIteratorArg(std.ro **_Arg)
	{
		return _Arg;
	}

	internal static unsafe void CopyRoIterator(std.ro **_Obj, std.ro **source)
	{
		*_Obj = *source;
	}

	internal static unsafe void InitRpListHead(std.rp *list)
	{
		*(long *)list = (long)jou((std.rk *)(nint)list);
	}

	internal static unsafe std.rl *ForwardRlPointer(std.rl *_Val)
	{
		return _Val;
	}

	internal static unsafe std.rl *CastRpToRlPointer(std.rp *list)
	{
		return (std.rl *)(nint)list;
	}

	internal static unsafe std.rr *ForwardRrPointer(std.rr *_Val)
	{
		return _Val;
	}

	internal static unsafe std.ro *ExchangeRoPointer(std.ro **_Val, std.ro **_New_val)
	{
		std.ro *old = *_Val;
		*_Val = *_New_val;
		return old;
	}

	internal static unsafe void NoOpRoRelease(std.ro **_Obj)
	{
	}

	internal static unsafe void DeallocateRo(std.rk *_Al, std.ro *_Ptr)
	{
		// 72 bytes matches AllocateRoArray's element size.
		delete(_Ptr, 72uL);
	}

	internal static unsafe std.rk *CastRmToRkPointer(std.rm *source)
	{
		return (std.rk *)(nint)source;
	}

	internal static unsafe std.rk *CastRpToRkPointer(std.rp *list)
	{
		return (std.rk *)(nint)list;
	}

	internal static unsafe void ClearRpList(std.rp *list)
	{
		// jpk receives the list as both list and allocator. ClearRqList does the same for std.rq.
		jpk((std.rl *)(nint)list, (std.rk *)(nint)list);
	}

	internal static unsafe void ClearRqList(std.rq *list)
	{
		jpk((std.rl *)(nint)list, (std.rk *)(nint)list);
	}

	internal static unsafe void ApplyColumnModifyAction(TColumnManager *manager, TColumn.TModifyAction *Action)
	{
		// Both methods forward the action unchanged to nne.
		nne(manager, Action);
	}

	internal static unsafe void ApplyColumnModifyActionCopy(TColumnManager *manager, TColumn.TModifyAction *Action)
	{
		nne(manager, Action);
	}

	internal static unsafe std.rx *ForwardRxPointer(std.rx *allocator)
	{
		return allocator;
	}

	internal static unsafe std.sa *AllocateSaArray(std.rx *allocator, ulong _Count)
	{
		// Uses the same 24-byte element size and limit as AllocateEntries24.
		if (_Count > 768614336404564650L)
		{
			ThrowLengthError();
		}
		ulong byteCount = _Count * 24;
		void* result;
		if (byteCount >= 4096)
		{
			result = AllocateLarge(byteCount);
		}
		else if (byteCount != 0)
		{
			result = @new(byteCount);
		}
		else
		{
			result = null;
		}
		return (std.sa *)(nint)result;
	}

	internal static unsafe void *AsVoidSaIterator(std.sa **_It)
	{
		return _It;
	}

	internal static unsafe std.sa **ForwardSaIterator(std.sa **_Val)
	{
		return _Val;
	}

	internal static unsafe std.sa **ForwardSaIteratorArg(std.sa **_Arg)
	{
		return _Arg;
	}

	internal static unsafe void CopySaIterator(std.sa **_Obj, std.sa **source)
	{
		*_Obj = *source;
	}

	internal static unsafe std.rx *CastRzToRxPointer(std.rz *source)
	{
		return (std.rx *)(nint)source;
	}

	internal static unsafe std.rx *CastSbToRxPointer(std.sb *list)
	{
		return (std.rx *)(nint)list;
	}

	internal static unsafe void NoOpRxRelease(std.rx *allocator, std.ColumnIteratorBase *_Ptr)
	{
	}

	internal static unsafe std.ColumnIteratorBase *ForwardMrPointer(std.ColumnIteratorBase *_Val)
	{
		return _Val;
	}

	internal static unsafe void DeallocateSa(std.rx *_Al, std.sa *_Ptr)
	{
		delete(_Ptr, 24uL);
	}

	internal static unsafe void NoOpSaRelease(std.sa **_Obj)
	{
	}

	internal static unsafe void DeallocateSaCopy(std.rx *_Al, std.sa *_Ptr)
	{
		delete(_Ptr, 24uL);
	}

	internal static unsafe void ClearSbList(std.sb *list)
	{
		// Same order as DestroyAndFreeBuffer: jqm runs on the leading block before the 24-byte
		// delete.
		std.sa *first = *(std.sa **)list;
		jqm((std.rx *)(nint)list, first);
		delete(first, 24uL);
	}

	internal static unsafe void ReleaseSbList(std.sb *list)
	{
		ClearSbList(list);
	}

	internal static unsafe TReference.TTypeEnum GetMatrixListType(TMatrixList *list)
	{
		// Returns a constant without reading the list. GetProfileListType and GetRiskSpecListType
		// below follow the same pattern.
		return TReference.TTypeEnum.ttMatrix;
	}

	internal static unsafe std.sf *ForwardSfPointer(std.sf *allocator)
	{
		return allocator;
	}

	internal static unsafe void NoOpMatrixRangeRelease(TMatrix **_First, TMatrix **_Last, std.sf *_Al)
	{
	}

	internal static unsafe void NoOpNyRelease(std.ny *list, TMatrix **_First, TMatrix **_Last)
	{
	}

	internal static unsafe std.sf *CastSgToSfPointer(std.sg *source)
	{
		return (std.sf *)(nint)source;
	}

	internal static unsafe std.sf *CastNyToSfPointer(std.ny *list)
	{
		return (std.sf *)(nint)list;
	}

	internal static unsafe void ClearNyList(std.ny *list)
	{
		jre(list);
	}

	internal static unsafe TReference.TTypeEnum GetProfileListType(TMSProfileList *list)
	{
		return TReference.TTypeEnum.ttPressProfile;
	}

	internal static unsafe std.sh *ForwardShPointer(std.sh *allocator)
	{
		return allocator;
	}

	internal static unsafe void NoOpProfileRangeRelease(TMSProfile **_First, TMSProfile **_Last, std.sh *_Al)
	{
	}

	internal static unsafe void NoOpOaRelease(std.oa *list, TMSProfile **_First, TMSProfile **_Last)
	{
	}

	internal static unsafe std.sh *CastSiToShPointer(std.si *source)
	{
		return (std.sh *)(nint)source;
	}

	internal static unsafe std.sh *CastOaToShPointer(std.oa *list)
	{
		return (std.sh *)(nint)list;
	}

	internal static unsafe void ClearOaList(std.oa *list)
	{
		jrt(list);
	}

	internal static unsafe void ClearOffSheetObjects(TOffSheetObjectList *list)
	{
		// The off-sheet list is cleared by nfh viewed as a TChunk, so the list must start with
		// that layout.
		nfh((TChunk *)(nint)list);
	}

	internal static unsafe TReference.TTypeEnum GetRiskSpecListType(TRiskSpecList *list)
	{
		return TReference.TTypeEnum.ttRisk;
	}

	internal static unsafe std.sj *ForwardSjPointer(std.sj *allocator)
	{
		return allocator;
	}

	internal static unsafe void NoOpRiskCdfRangeRelease(TRiskCDFSpec **_First, TRiskCDFSpec **_Last, std.sj *_Al)
	{
	}

	internal static unsafe void NoOpNwRelease(std.nw *list, TRiskCDFSpec **_First, TRiskCDFSpec **_Last)
	{
	}

	internal static unsafe std.sj *CastSkToSjPointer(std.sk *source)
	{
		return (std.sj *)(nint)source;
	}

	internal static unsafe std.sj *CastNwToSjPointer(std.nw *list)
	{
		return (std.sj *)(nint)list;
	}

	internal static unsafe void ClearNwList(std.nw *list)
	{
		jsj(list);
	}

	internal static unsafe sbyte ReadMetaAsSbyte(int *_Meta)
	{
		// Only the low 8 bits are kept: 200 becomes -56 and 300 becomes 44.
		return (sbyte)(*_Meta);
	}

	[return: MarshalAs(UnmanagedType.U1)]
	internal static unsafe bool MetaValuesEqual(int *_Left, int *_Right)
	{
		return (byte)((*_Left == *_Right) ? 1 : 0) != 0;
	}

	internal static unsafe int ReadCharValue(sbyte* _Ch)
	{
		// The byte cast maps the character to 0..255, so sbyte -56 reads as 200 instead of staying
		// negative.
		return (byte)(*_Ch);
	}

	internal static int GetNoPosition()
	{
		return -1;
	}
}
