/*
 * Static helpers that let code working on raw native structures allocate, copy, tear down and
 * compare them, plus a few numeric helpers and fixed answers for actions, parsers and dialogs.
 * Most pointer helpers treat the first eight bytes of a structure as its stored value, such as a
 * node, element, head or handle address, and read, write or swap it with plain memory access. The
 * allocation helpers share one pattern: send a count whose byte size would pass 2^64 to
 * ThrowBadArrayLength before multiplying, send requests of 4096 bytes or more to AllocateLarge and
 * smaller nonzero ones to @new, and return null for zero. The handle helpers keep a managed object
 * reachable from native memory through a GCHandle stored in such a slot; each slot must go through
 * its Init helper before Set or Get, and through Release once.
 */
using System;
using System.Runtime.InteropServices;
using WeldeMex.Aceit.AceEngine;

internal partial class Module1
{
    #region Methods

    /// <summary>
    /// True for Meth values 2, 3, 14, 15, 17, 19 and 20 and false for every other value; a is never
    /// read, so the answer depends on Meth alone. No value passes both this check and
    /// IsSecondMethodGroup, and a value such as 1 passes neither.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool IsFirstMethodGroup(TICE* a, int Meth) {
        switch (Meth) {
        case 2:
        case 3:
        case 17:
        case 15:
        case 14:
        case 19:
        case 20:
            return true;
        }

        return false;
    }

    /// <summary>
    /// True only for Meth 4 or 16; a is never read.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool IsSecondMethodGroup(TICE* a, int Meth) {
        switch (Meth) {
        case 4:
        case 16:
            return true;
        }

        return false;
    }

    /// <summary>
    /// Turns the one-based Item into the zero-based index CheckItemIndex expects: Item 1 checks
    /// index 0, and Item 0 passes index -1 through unchanged.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool CheckItem(TICE* a, int Item) {
        return CheckItemIndex(a, Item - 1);
    }

    /// <summary>
    /// Tears the paste action down through the general action destructor, addressing it through its
    /// base action pointer.
    /// </summary>
    internal static unsafe void DisposePasteRowsAction(TItemManager.TPasteRowsAction* a) {
        DestructAction((TActivityDirector.TAction*)a);
    }

    /// <summary>
    /// Returns true for every paste action; the action is not inspected.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool IsPasteRowsUndoable(TItemManager.TPasteRowsAction* a) {
        return true;
    }

    /// <summary>
    /// Returns true for every paste action, without inspecting it.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool IsPasteRowsRedoable(TItemManager.TPasteRowsAction* a) {
        return true;
    }

    /// <summary>
    /// Returns 96 for any action passed in, including null.
    /// </summary>
    internal static unsafe int GetActionId(TActivityDirector.TAction* a) {
        return 96;
    }

    /// <summary>
    /// Returns false for every action; the action is not read.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool IsActionMergeable(TActivityDirector.TAction* a) {
        return false;
    }

    /// <summary>
    /// Returns false for every action; the action is not read.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool IsActionSilent(TActivityDirector.TAction* a) {
        return false;
    }

    /// <summary>
    /// Returns true for every action; the action is not read.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool IsActionRecorded(TActivityDirector.TAction* a) {
        return true;
    }

    /// <summary>
    /// Thin wrapper over Math.Abs: NaN stays NaN and both infinities give positive infinity.
    /// </summary>
    internal static double abs(double _Xx) {
        return Math.Abs(_Xx);
    }

    /// <summary>
    /// Rounds the magnitude to the given number of decimals and then reapplies the sign. Scaling by
    /// 10^decimal and subtracting 0.49 before Ceiling moves a scaled value up to the next whole
    /// number once its fraction is above 0.49. With one decimal, 1.25 scales to 12.5, 12.01 ceils
    /// to 13, result 1.3; 1.24 scales to 12.4, 11.91 ceils to 12, result 1.2.
    /// </summary>
    internal static double RoundToDecimals(double Value, int @decimal) {
        double a;
        int b;
        // Zero takes the positive branch, so b is 1 and zero input returns 0.
        if (Value >= 0.0) {
            b = 1;
        }
        else {
            b = -1;
        }

        // A negative decimal gives a fraction here, for example -1 gives 0.1, so the value is
        // rounded to tens instead.
        a = Math.Pow(10.0, (double)@decimal);
        // For negative input the ceiling works on the negative scaled value: -1.25 with one
        // decimal becomes -12.5 - 0.49 = -12.99, ceils to -12 and returns -1.2, while 1.25 returns
        // 1.3. Math.Abs strips whatever sign the division left and b restores the input's sign.
        return Math.Abs(Math.Ceiling(a * Value - 0.49) / a) * b;
    }

    /// <summary>
    /// Exact negation of ConfigurationsEqual, so for any pair exactly one of the two returns true.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool ConfigurationsDiffer(TConfiguration* lhs, TConfiguration* rhs) {
        return !ConfigurationsEqual(lhs, rhs);
    }

    /// <summary>
    /// Placement delete matching the first placement new overload; it frees nothing, because
    /// placement new never allocated anything.
    /// </summary>
    internal static unsafe void PlacementDelete(void* A_0, void* A_1, PlacementScopeOne.__clr_placement_new_t A_2) {
    }

    /// <summary>
    /// Placement new hands back the caller's buffer untouched and ignores the size, so the caller
    /// must already own memory at _Where large enough for the object.
    /// </summary>
    internal static unsafe void* PlacementNew(ulong __unnamed000, void* _Where, PlacementScopeOne.__clr_placement_new_t __unnamed002) {
        return _Where;
    }

    /// <summary>
    /// True only when Left is below Right and the two are not within NearlyEqual's tolerance, so
    /// values that differ by less than that tolerance never count as less. For inputs that are not
    /// NaN this is exactly the negation of IsGreaterOrNearlyEqual.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool IsClearlyLess(double Left, double Right) {
        int a;
        if (Left < Right && !NearlyEqual(Left, Right)) {
            a = 1;
        }
        else {
            a = 0;
        }

        return (a & 1) != 0;
    }

    /// <summary>
    /// Combines two rand calls, the first times 128 plus the second, and maps the sum by modulo
    /// onto 1..RandomRange when RandomRange is positive. Example: first call 3, second 5,
    /// RandomRange 100 gives 3*128 + 5 = 389, 389 % 100 = 89, result 90. The first call always
    /// feeds the multiplied part because a is computed before the return expression.
    /// </summary>
    internal static int RandomNumber() {
        int a = rand() * 128;
        return (rand() + a) % RandomRange + 1;
    }

    /// <summary>
    /// True when Left is at least Right or the two are NearlyEqual, so a Left slightly below Right
    /// still passes when the gap is within tolerance.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static bool IsGreaterOrNearlyEqual(double Left, double Right) {
        int a;
        if (!(Left >= Right) && !NearlyEqual(Left, Right)) {
            a = 0;
        }
        else {
            a = 1;
        }

        return (a & 1) != 0;
    }

    /// <summary>
    /// Reads the anchor's first pointer-sized field as its session format; nothing is checked, so a
    /// must point at a live anchor.
    /// </summary>
    internal static unsafe TSessionFormat* GetSessionFormat(DrawingAnchor* a) {
        return *((TSessionFormat**)a);
    }

    /// <summary>
    /// Validity is decided wholly by CheckEquation on the same pointer.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool IsValidEquation(sbyte* equation) {
        return CheckEquation(equation);
    }

    /// <summary>
    /// Second placement new overload with the same behaviour: returns _Where unchanged.
    /// </summary>
    internal static unsafe void* PlacementNew(ulong __unnamed000, void* _Where, PlacementScopeTwo.__clr_placement_new_t __unnamed002) {
        return _Where;
    }

    /// <summary>
    /// Hands the exception pointer to the runtime destroy routine; the storage holding a stays
    /// owned by the caller.
    /// </summary>
    internal static unsafe void DestroyExceptionPtr(std.exception_ptr* a) {
        __ExceptionPtrDestroy((void*)a);
    }

    [System.Runtime.CompilerServices.SpecialName]
    internal static unsafe std.exception_ptr* AssignExceptionPtr(std.exception_ptr* a, std.exception_ptr* _Rhs) {
        __ExceptionPtrCopy((void*)a, (void*)_Rhs);
        return a;
    }

    [System.Runtime.CompilerServices.SpecialName]
    internal static unsafe std.NativeCopyable* AssignCopyable(std.NativeCopyable* a, std.NativeCopyable* A_0) {
        return a;
    }

    [System.Runtime.CompilerServices.SpecialName]
    internal static unsafe TCaseManager.TOrderedIDList* AssignOrderedIdList(TCaseManager.TOrderedIDList* a, TCaseManager.TOrderedIDList* A_0) {
        AssignIdListBase((std.IdListBase*)a, (std.IdListBase*)A_0);
        return a;
    }

    /// <summary>
    /// Tidies the vector's storage through TidyEntryVector; the vector object itself stays where it
    /// is.
    /// </summary>
    internal static unsafe void DestroyEntryVector(std.EntryVector* a) {
        TidyEntryVector(a);
    }

    /// <summary>
    /// The holder's first field is the owned vector; when it is null nothing is owned and the call
    /// does nothing. The holder's field is not written, so it keeps the old address after tidying.
    /// </summary>
    internal static unsafe void ReleaseEntryVector(std.EntryVectorPointer* a) {
        std.EntryVector* b = *((std.EntryVector**)a);
        if (b != null) {
            TidyEntryVector(b);
        }
    }

    /// <summary>
    /// Same pattern for the tagged item source held in the first field; null means nothing to tidy.
    /// </summary>
    internal static unsafe void ReleaseTaggedItemVector(std.TaggedItemVectorPointer* a) {
        std.TaggedItemSource* b = *((std.TaggedItemSource**)a);
        if (b != null) {
            TidyTaggedItemVector(b);
        }
    }

    /// <summary>
    /// Same pattern for the tag vector held in the first field; null means nothing to tidy.
    /// </summary>
    internal static unsafe void ReleaseTagVector(std.TagVectorPointer* a) {
        std.TagVector* b = *((std.TagVector**)a);
        if (b != null) {
            TidyTagVector(b);
        }
    }

    /// <summary>
    /// The allocator lives at the vector's own address, so this cast returns the vector pointer
    /// typed as its allocator.
    /// </summary>
    internal static unsafe std.TagAllocator* GetTagAllocator(std.TagVector* a) {
        return (std.TagAllocator*)a;
    }

    /// <summary>
    /// Copying an allocator ignores _Al and returns the target as it is.
    /// </summary>
    internal static unsafe std.TagAllocator* CopyTagAllocator(std.TagAllocator* a, std.TagAllocator* _Al) {
        return a;
    }

    /// <summary>
    /// The tagged item allocator shares the source's address, so the pointer is only retyped.
    /// </summary>
    internal static unsafe std.TaggedItemAllocator* GetTaggedItemAllocator(std.TaggedItemSource* a) {
        return (std.TaggedItemAllocator*)a;
    }

    internal static unsafe std.TaggedItemAllocator* CopyTaggedItemAllocator(std.TaggedItemAllocator* a, std.TaggedItemAllocator* _Al) {
        return a;
    }

    /// <summary>
    /// The iterator holds only the node address: _Pnode goes into its first slot and _Plist is not
    /// stored.
    /// </summary>
    internal static unsafe std.NodeIterator* InitNodeIterator(std.NodeIterator* a, std.ListNode* _Pnode, std.NodeList* _Plist) {
        *((long*)a) = (long)_Pnode;
        return a;
    }

    /// <summary>
    /// Copies the list's first field into iterator b and returns b; note the direction, a is the
    /// source.
    /// </summary>
    internal static unsafe std.NodeIterator* CopyIdListIterator(std.IdListBase* a, std.NodeIterator* b) {
        *((long*)b) = *((long*)a);
        return b;
    }

    internal static unsafe std.NodeAllocator* CopyNodeAllocator(std.NodeAllocator* a, std.NodeAllocator* _Al) {
        return a;
    }

    /// <summary>
    /// The entry allocator shares the vector's address, so the pointer is only retyped.
    /// </summary>
    internal static unsafe std.EntryAllocator* GetEntryAllocator(std.EntryVector* a) {
        return (std.EntryAllocator*)a;
    }

    internal static unsafe std.EntryAllocator* CopyEntryAllocator(std.EntryAllocator* a, std.EntryAllocator* _Al) {
        return a;
    }

    /// <summary>
    /// The pair also begins with its allocator, so the same retyping applies.
    /// </summary>
    internal static unsafe std.TagAllocator* GetTagPairAllocator(std.TagVectorPair* a) {
        return (std.TagAllocator*)a;
    }

    internal static unsafe std.TagAllocator* GetTagAllocatorConst(std.TagVector* a) {
        return (std.TagAllocator*)a;
    }

    /// <summary>
    /// The elements are bare pointers with nothing to destroy, so the range is left as it is.
    /// </summary>
    internal static unsafe void DestroyTagRange(std.TagVector* a, TTag** _First, TTag** _Last) {
    }

    /// <summary>
    /// Allocates raw storage for _Count tag pointers at eight bytes each; nothing is constructed in
    /// it.
    /// </summary>
    internal static unsafe TTag** AllocateTags(std.TagAllocator* a, ulong _Count) {
        TTag** b;
        ulong c;
        void* d;
        // 2305843009213693951 is the largest count whose product with 8 fits in 64 bits; the check
        // runs before the multiplication so that a larger count goes to ThrowBadArrayLength
        // instead of wrapping.
        if (_Count > 2305843009213693951UL) {
            ThrowBadArrayLength();
        }

        c = _Count * 8UL;
        // With eight-byte slots, 600 tags need 4800 bytes and take AllocateLarge, while 10 tags
        // need 80 bytes and take @new.
        if (c >= 4096UL) {
            d = AllocateLarge(c);
        }
        else if (c != 0UL) {
            d = @new(c);
        }
        else {
            // A zero count allocates nothing and yields null, so callers must accept a null buffer
            // for an empty request.
            d = null;
        }

        b = (TTag**)d;
        return b;
    }

    internal static unsafe std.TaggedItemAllocator* GetTaggedItemPairAllocator(std.TaggedItemVectorPair* a) {
        return (std.TaggedItemAllocator*)a;
    }

    internal static unsafe std.TaggedItemAllocator* GetTaggedItemAllocatorConst(std.TaggedItemSource* a) {
        return (std.TaggedItemAllocator*)a;
    }

    /// <summary>
    /// Same allocation scheme as AllocateTags, at 56 bytes per tagged item.
    /// </summary>
    internal static unsafe TTagManager.TTaggedItem* AllocateTaggedItems(std.TaggedItemAllocator* a, ulong _Count) {
        TTagManager.TTaggedItem* b;
        ulong c;
        void* d;
        // 329406144173384850 is the largest count whose 56-byte total stays below 2^64.
        if (_Count > 329406144173384850UL) {
            ThrowBadArrayLength();
        }

        c = _Count * 56UL;
        // 73 items need 4088 bytes and use @new; 74 need 4144 bytes and use AllocateLarge.
        if (c >= 4096UL) {
            d = AllocateLarge(c);
        }
        else if (c != 0UL) {
            d = @new(c);
        }
        else {
            d = null;
        }

        b = (TTagManager.TTaggedItem*)d;
        return b;
    }

    internal static unsafe std.EntryAllocator* GetEntryPairAllocator(std.EntryVectorPair* a) {
        return (std.EntryAllocator*)a;
    }

    internal static unsafe std.EntryAllocator* GetEntryAllocatorConst(std.EntryVector* a) {
        return (std.EntryAllocator*)a;
    }

    /// <summary>
    /// Same allocation scheme, at 104 bytes per entry.
    /// </summary>
    internal static unsafe TCase.TEntry* AllocateEntries(std.EntryAllocator* a, ulong _Count) {
        TCase.TEntry* b;
        ulong c;
        void* d;
        // 177372539170284150 is the largest count whose 104-byte total stays below 2^64.
        if (_Count > 177372539170284150UL) {
            ThrowBadArrayLength();
        }

        c = _Count * 104UL;
        // 39 entries need 4056 bytes and use @new; 40 need 4160 bytes and use AllocateLarge.
        if (c >= 4096UL) {
            d = AllocateLarge(c);
        }
        else if (c != 0UL) {
            d = @new(c);
        }
        else {
            d = null;
        }

        b = (TCase.TEntry*)d;
        return b;
    }

    internal static unsafe std.TagAllocator* GetTagPairAllocatorConst(std.TagVectorPair* a) {
        return (std.TagAllocator*)a;
    }

    internal static unsafe std.TaggedItemAllocator* GetTaggedItemPairAllocatorConst(std.TaggedItemVectorPair* a) {
        return (std.TaggedItemAllocator*)a;
    }

    internal static unsafe std.EntryAllocator* GetEntryPairAllocatorConst(std.EntryVectorPair* a) {
        return (std.EntryAllocator*)a;
    }

    /// <summary>
    /// Passes the move of _First.._Last into raw storage at _Dest to UninitializedMoveTags, with
    /// the vector serving as allocator, and returns its result.
    /// </summary>
    internal static unsafe TTag** RelocateTags(std.TagVector* a, TTag** _First, TTag** _Last, TTag** _Dest) {
        TTag** c;
        c = UninitializedMoveTags(_First, _Last, _Dest, (std.TagAllocator*)a);
        return c;
    }

    /// <summary>
    /// Same delegation for tagged items, with the source serving as allocator.
    /// </summary>
    internal static unsafe TTagManager.TTaggedItem* RelocateTaggedItems(std.TaggedItemSource* a, TTagManager.TTaggedItem* _First, TTagManager.TTaggedItem* _Last, TTagManager.TTaggedItem* _Dest) {
        TTagManager.TTaggedItem* c;
        c = UninitializedMoveTaggedItems(_First, _Last, _Dest, (std.TaggedItemAllocator*)a);
        return c;
    }

    /// <summary>
    /// Forwarding helper: returns its argument untouched.
    /// </summary>
    internal static unsafe std.ValueRef* ForwardValue(std.ValueRef* _Arg) {
        return _Arg;
    }

    /// <summary>
    /// Stores the new head and returns the previous one; these are plain reads and writes with no
    /// interlocked operation, so the swap is not atomic.
    /// </summary>
    internal static unsafe std.NodeHeadPointer* ExchangeHeadPointer(std.NodeHeadPointer** _Val, void** _New_val) {
        long b;
        b = *((long*)_Val);
        *((long*)_Val) = *((long*)_New_val);
        return (std.NodeHeadPointer*)b;
    }

    /// <summary>
    /// Same delegation for entries, with the vector serving as allocator.
    /// </summary>
    internal static unsafe TCase.TEntry* RelocateEntries(std.EntryVector* a, TCase.TEntry* _First, TCase.TEntry* _Last, TCase.TEntry* _Dest) {
        TCase.TEntry* c;
        c = UninitializedMoveEntries(_First, _Last, _Dest, (std.EntryAllocator*)a);
        return c;
    }

    /// <summary>
    /// Tag pointers need no destruction, so this does nothing.
    /// </summary>
    internal static unsafe void DestroyTagPointers(TTag** _First, TTag** _Last, std.TagAllocator* _Al) {
    }

    /// <summary>
    /// Byte size for _Count tagged items at 56 each, behind the same overflow guard as
    /// AllocateTaggedItems; 3 items give 168 bytes.
    /// </summary>
    internal static ulong TaggedItemByteCount(ulong _Count) {
        if (_Count > 329406144173384850UL) {
            ThrowBadArrayLength();
        }

        return _Count * 56UL;
    }

    internal static unsafe std.TagAllocator* ForwardTagAllocator(std.TagAllocator* _Arg) {
        return _Arg;
    }

    /// <summary>
    /// Dereferences the iterator slot to get the stored tag pointer.
    /// </summary>
    internal static unsafe TTag** ReadTagPointer(TTag*** _It) {
        return *_It;
    }

    internal static unsafe std.TaggedItemAllocator* ForwardTaggedItemAllocator(std.TaggedItemAllocator* _Arg) {
        return _Arg;
    }

    internal static unsafe TTagManager.TTaggedItem* ReadTaggedItemPointer(TTagManager.TTaggedItem** _It) {
        return *_It;
    }

    internal static unsafe std.NodeAllocator* ForwardNodeAllocator(std.NodeAllocator* _Arg) {
        return _Arg;
    }

    internal static unsafe std.NodeHeadPointer** ForwardHeadPointer(std.NodeHeadPointer** _Arg) {
        return _Arg;
    }

    internal static unsafe std.EntryAllocator* ForwardEntryAllocator(std.EntryAllocator* _Arg) {
        return _Arg;
    }

    internal static unsafe TCase.TEntry* ReadEntryPointer(TCase.TEntry** _It) {
        return *_It;
    }

    internal static unsafe TTagManager.TTaggedItem* TaggedItemAddress(TTagManager.TTaggedItem* _Ptr) {
        return _Ptr;
    }

    internal static unsafe TCase.TEntry* EntryAddress(TCase.TEntry* _Ptr) {
        return _Ptr;
    }

    /// <summary>
    /// Destroys one entry in place through DestructEntry with flag 0; the allocator argument is not
    /// used.
    /// </summary>
    internal static unsafe void DestroyEntry(std.EntryAllocator* __unnamed000, TCase.TEntry* _Ptr) {
        DestructEntry(_Ptr, 0U);
    }

    /// <summary>
    /// Copies the node address from slot a into slot _Obj.
    /// </summary>
    internal static unsafe void AssignNodePointer(std.ListNode** _Obj, std.ListNode** a) {
        *((long*)_Obj) = *((long*)a);
    }

    /// <summary>
    /// Stores the new node address and returns the old one, using plain reads and writes.
    /// </summary>
    internal static unsafe std.ListNode* ExchangeNodePointer(std.ListNode** _Val, std.ListNode** _New_val) {
        long b;
        b = *((long*)_Val);
        *((long*)_Val) = *((long*)_New_val);
        return (std.ListNode*)b;
    }

    /// <summary>
    /// Destroying the exception base does nothing.
    /// </summary>
    internal static unsafe void DestroyException(std.ExceptionBase* a) {
    }

    /// <summary>
    /// Iterators differ exactly when their stored node addresses differ.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool NodeIteratorsDiffer(std.NodeIterator* a, std.NodeIterator* _Right) {
        return *((long*)a) != *((long*)_Right);
    }

    /// <summary>
    /// Iterators are equal exactly when their stored node addresses match.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool NodeIteratorsEqual(std.NodeIterator* a, std.NodeIterator* _Right) {
        return *((long*)a) == *((long*)_Right);
    }

    /// <summary>
    /// The node's value sits 16 bytes past the node address, so a node at 4096 yields a value
    /// pointer of 4112.
    /// </summary>
    internal static unsafe int* NodeValue(std.NodeIterator* a) {
        return (int*)(*((long*)a) + 16L);
    }

    internal static unsafe TTag** TagAddress(TTag** _Ptr) {
        return _Ptr;
    }

    internal static unsafe TTag** ReadTagSlot(TTag*** _Val) {
        return *_Val;
    }

    /// <summary>
    /// Same exchange as ExchangeNodePointer: new address stored, old one returned.
    /// </summary>
    internal static unsafe std.ListNode* SwapNodePointer(std.ListNode** _Val, std.ListNode** _New_val) {
        long b;
        b = *((long*)_Val);
        *((long*)_Val) = *((long*)_New_val);
        return (std.ListNode*)b;
    }

    internal static unsafe std.ListNode** ForwardNodePointer(std.ListNode** _Arg) {
        return _Arg;
    }

    /// <summary>
    /// Same exchange, reading the new address through a void pointer slot.
    /// </summary>
    internal static unsafe std.ListNode* ExchangeNodePointerRaw(std.ListNode** _Val, void** _New_val) {
        long b;
        b = *((long*)_Val);
        *((long*)_Val) = *((long*)_New_val);
        return (std.ListNode*)b;
    }

    internal static unsafe TTag** ForwardTagPointer(TTag** _Arg) {
        return _Arg;
    }

    /// <summary>
    /// Constructs a tag slot by copying the pointer stored in a; the allocator is not used.
    /// </summary>
    internal static unsafe void ConstructTag(std.TagAllocator* __unnamed000, TTag** _Ptr, TTag** a) {
        *((long*)_Ptr) = *((long*)a);
    }

    internal static unsafe TTagManager.TTaggedItem* ForwardTaggedItem(TTagManager.TTaggedItem* _Arg) {
        return _Arg;
    }

    internal static unsafe TCase.TEntry* ForwardEntry(TCase.TEntry* _Arg) {
        return _Arg;
    }

    /// <summary>
    /// Copy-constructs the entry at _Ptr from a through CopyConstructEntry; the allocator is not
    /// used.
    /// </summary>
    internal static unsafe void ConstructEntry(std.EntryAllocator* __unnamed000, TCase.TEntry* _Ptr, TCase.TEntry* a) {
        CopyConstructEntry(_Ptr, a);
    }

    internal static unsafe void* TagVoidPointer(TTag** _It) {
        return (void*)_It;
    }

    internal static unsafe void* TaggedItemVoidPointer(TTagManager.TTaggedItem* _It) {
        return (void*)_It;
    }

    internal static unsafe void* EntryVoidPointer(TCase.TEntry* _It) {
        return (void*)_It;
    }

    /// <summary>
    /// Reads the filter range's first field as its tag.
    /// </summary>
    internal static unsafe TTag* GetFilterRangeTag(FilterRange* a) {
        return *((TTag**)a);
    }

    /// <summary>
    /// Compares the element addresses the two iterators hold.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool TagIteratorsDiffer(std.TagConstIterator* a, std.TagConstIterator* _Right) {
        return *((long*)a) != *((long*)_Right);
    }

    /// <summary>
    /// Steps one element forward, eight bytes or one tag pointer. There is no end check, so callers
    /// stop by comparing against an end iterator with TagIteratorsDiffer.
    /// </summary>
    internal static unsafe std.TagConstIterator* AdvanceTagIterator(std.TagConstIterator* a) {
        *((long*)a) = *((long*)a) + 8L;
        return a;
    }

    /// <summary>
    /// Returns the slot address the iterator currently holds.
    /// </summary>
    internal static unsafe TTag** TagIteratorPointer(std.TagConstIterator* a) {
        return *((TTag***)a);
    }

    /// <summary>
    /// Reads the merged region's first field as its tag manager.
    /// </summary>
    internal static unsafe TTagManager* GetTagManager(MergedRegion* a) {
        return *((TTagManager**)a);
    }

    /// <summary>
    /// Copies the vector's first field into iterator b and returns b; a is the source.
    /// </summary>
    internal static unsafe std.TagIterator* CopyTagIterator(std.TagVector* a, std.TagIterator* b) {
        *((long*)b) = *((long*)a);
        return b;
    }

    /// <summary>
    /// Stores A_0 as the cursor position; the container A_1 is not kept.
    /// </summary>
    internal static unsafe std.TagIterator* InitTagCursor(std.TagIterator* a, TTag** A_0, std._Container_base0* A_1) {
        *((long*)a) = (long)A_0;
        return a;
    }

    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool TagIteratorsEqual(std.TagConstIterator* a, std.TagConstIterator* _Right) {
        return *((long*)a) == *((long*)_Right);
    }

    /// <summary>
    /// Stores _Parg as the iterator position; _Pvector is not kept.
    /// </summary>
    internal static unsafe std.TagConstIterator* InitTagIterator(std.TagConstIterator* a, TTag** _Parg, std._Container_base0* _Pvector) {
        *((long*)a) = (long)_Parg;
        return a;
    }

    /// <summary>
    /// The range check does nothing, so mismatched iterators are not caught here.
    /// </summary>
    internal static unsafe void CheckTagRange(std.TagConstIterator* a, std.TagConstIterator* _Right) {
    }

    internal static unsafe std.ForwardedItem* ForwardItem(std.ForwardedItem* _Val) {
        return _Val;
    }

    /// <summary>
    /// Placement delete for the third overload; nothing was allocated, so nothing is freed.
    /// </summary>
    internal static unsafe void PlacementDelete(void* A_0, void* A_1, PlacementScopeThree.__clr_placement_new_t A_2) {
    }

    internal static unsafe void* PlacementNew(ulong __unnamed000, void* _Where, PlacementScopeThree.__clr_placement_new_t __unnamed002) {
        return _Where;
    }

    /// <summary>
    /// Tidies the tag vector's storage; the vector object stays in place.
    /// </summary>
    internal static unsafe void DestroyTagVector(std.TagVector* a) {
        TidyTagVector(a);
    }

    /// <summary>
    /// Tidies the tagged item source's storage; the object stays in place.
    /// </summary>
    internal static unsafe void DestroyTaggedItemVector(std.TaggedItemSource* a) {
        TidyTaggedItemVector(a);
    }

    /// <summary>
    /// Returns the current time from _time64 as seconds since the epoch, also writing it through
    /// _Time when that pointer is not null.
    /// </summary>
    internal static unsafe long GetClockTime(long* _Time) {
        return _time64(_Time);
    }

    /// <summary>
    /// The same address serves as both vector base and allocator when tidying.
    /// </summary>
    internal static unsafe void DestroyEntryCountList(std.EntryCountList* a) {
        TidyEntryCounts((std.EntryCountVectorBase*)a, (std.EntryCountAllocator*)a);
    }

    /// <summary>
    /// Same tidying as DestroyEntryCountList, for the vector form.
    /// </summary>
    internal static unsafe void DestroyEntryCountVector(std.EntryCountVector* a) {
        TidyEntryCounts((std.EntryCountVectorBase*)a, (std.EntryCountAllocator*)a);
    }

    /// <summary>
    /// Releasing a whole block does nothing here.
    /// </summary>
    internal static unsafe void DeallocateEntryCounts(std.EntryCountVectorBase* a, std.EntryCountPair* _Ptr) {
    }

    internal static unsafe std.EntryCountVectorBase* GetEntryCountBase(std.EntryCountVector* a) {
        return (std.EntryCountVectorBase*)a;
    }

    internal static unsafe std.EntryCountAllocator* GetEntryCountAllocator(std.EntryCountVector* a) {
        return (std.EntryCountAllocator*)a;
    }

    internal static unsafe std.EntryCountAllocator* GetEntryCountPairAllocator(std.EntryCountVectorPair* a) {
        return (std.EntryCountAllocator*)a;
    }

    /// <summary>
    /// Builds the head through NewEntryCountHead, with the object acting as its own allocator, and
    /// stores the head address in the first field; this must run before the vector is used.
    /// </summary>
    internal static unsafe void InitEntryCountVector(std.EntryCountVector* a) {
        *((long*)a) = (long)NewEntryCountHead((std.EntryCountAllocator*)a);
    }

    internal static unsafe std.EntryCountVectorBase* ForwardEntryCountBase(std.EntryCountVectorBase* _Val) {
        return _Val;
    }

    internal static unsafe std.EntryCountPair* AllocateEntryCounts(std.EntryCountAllocator* a, ulong _Count) {
        std.EntryCountPair* b;
        ulong c;
        void* d;
        if (_Count > 329406144173384850UL) {
            ThrowBadArrayLength();
        }

        c = _Count * 56UL;
        if (c >= 4096UL) {
            d = AllocateLarge(c);
        }
        else if (c != 0UL) {
            d = @new(c);
        }
        else {
            d = null;
        }

        b = (std.EntryCountPair*)d;
        return b;
    }

    internal static unsafe void DestroyEntryCountTable(std.EntryCountTable* a) {
        TidyEntryCountTable((std.EntryCountTableBase*)a);
    }

    /// <summary>
    /// Reports the same limit AllocateEntryCounts enforces, so any count up to it passes that
    /// guard.
    /// </summary>
    internal static unsafe ulong MaxEntryCounts(std.EntryCountVector* a) {
        return 329406144173384850UL;
    }

    internal static unsafe std.EntryCountAllocator* GetEntryCountAllocatorConst(std.EntryCountVector* a) {
        return (std.EntryCountAllocator*)a;
    }

    /// <summary>
    /// Same limit as MaxEntryCounts, taken from the allocator side.
    /// </summary>
    internal static unsafe ulong MaxEntryCountsFor(std.EntryCountAllocator* A_0) {
        return 329406144173384850UL;
    }

    internal static unsafe std.EntryCountAllocator* GetEntryCountPairAllocatorConst(std.EntryCountVectorPair* a) {
        return (std.EntryCountAllocator*)a;
    }

    /// <summary>
    /// The tuple holds a reference as a pointer: b goes into the first slot, and PairRefTupleValue
    /// reads it back.
    /// </summary>
    internal static unsafe std.PairRefTuple* InitPairRefTuple(std.PairRefTuple* a, int* b) {
        *((long*)a) = (long)b;
        return a;
    }

    internal static unsafe std.NativeCopyable* InitCopyable(std.NativeCopyable* a) {
        return a;
    }

    internal static unsafe std.IndexTuple* InitIndexTuple(std.IndexTuple* a, int* b) {
        *((long*)a) = (long)b;
        return a;
    }

    /// <summary>
    /// Stores the new pair pointer and returns the old one, using plain reads and writes.
    /// </summary>
    internal static unsafe std.EntryCountPair* ExchangeEntryCountPointer(std.EntryCountPair** _Val, std.EntryCountPair** _New_val) {
        long b;
        b = *((long*)_Val);
        *((long*)_Val) = *((long*)_New_val);
        return (std.EntryCountPair*)b;
    }

    /// <summary>
    /// Frees one pair, 56 bytes, the same element size AllocateEntryCounts uses; the allocator is
    /// not used.
    /// </summary>
    internal static unsafe void DeallocateEntryCount(std.EntryCountAllocator* _Al, std.EntryCountPair* _Ptr) {
        delete((void*)_Ptr, 56UL);
    }

    /// <summary>
    /// Copies the pair pointer from slot a into slot _Obj.
    /// </summary>
    internal static unsafe void AssignEntryCountPointer(std.EntryCountPair** _Obj, std.EntryCountPair** a) {
        *((long*)_Obj) = *((long*)a);
    }

    /// <summary>
    /// Clearing does nothing: the slot keeps its value.
    /// </summary>
    internal static unsafe void ClearEntryCountPointer(std.EntryCountPair** _Obj) {
    }

    internal static unsafe std.TupleArgs* ForwardTupleArgs(std.TupleArgs* _Val) {
        return _Val;
    }

    internal static unsafe std.EntryCountPair* ExchangeEntryCountPointerRaw(std.EntryCountPair** _Val, void** _New_val) {
        long b;
        b = *((long*)_Val);
        *((long*)_Val) = *((long*)_New_val);
        return (std.EntryCountPair*)b;
    }

    internal static unsafe std.EntryCountVectorBase* GetEntryCountBaseConst(std.EntryCountVector* a) {
        return (std.EntryCountVectorBase*)a;
    }

    internal static unsafe std.ArgBox* GetEntryCountArgs(std.EntryCountVector* a) {
        return (std.ArgBox*)a;
    }

    internal static unsafe std.EntryCountAllocator* SelfEntryCountAllocator(std.EntryCountAllocator* a) {
        return a;
    }

    internal static unsafe std.ArgBox* GetArgBox(std.EntryCountArgs* a) {
        return (std.ArgBox*)a;
    }

    /// <summary>
    /// The int sits at the start of the argument block, so the pointer is only retyped.
    /// </summary>
    internal static unsafe int* TupleArgsIndex(std.TupleArgs* _Val) {
        return (int*)_Val;
    }

    internal static unsafe std.EntryCountPair** ForwardEntryCountPointer(std.EntryCountPair** _Arg) {
        return _Arg;
    }

    /// <summary>
    /// Stores _This_arg in the tuple's first slot, as InitPairRefTuple does.
    /// </summary>
    internal static unsafe std.PairRefTuple* InitPairRefTupleFrom(std.PairRefTuple* a, int* _This_arg) {
        *((long*)a) = (long)_This_arg;
        return a;
    }

    internal static unsafe std.piecewise_construct_t* ForwardPiecewise(std.piecewise_construct_t* _Arg) {
        return _Arg;
    }

    internal static unsafe std.PairRefTuple* ForwardPairRefTuple(std.PairRefTuple* _Arg) {
        return _Arg;
    }

    internal static unsafe std.NativeCopyable* ForwardCopyable(std.NativeCopyable* _Arg) {
        return _Arg;
    }

    /// <summary>
    /// Moves by copying the pointer value; the source slot a is left unchanged.
    /// </summary>
    internal static unsafe void MoveEntryCountPointer(std.EntryCountPair** _Obj, std.EntryCountPair** a) {
        *((long*)_Obj) = *((long*)a);
    }

    internal static unsafe std.EntryCountPair** ForwardEntryCountPointerRef(std.EntryCountPair** _Arg) {
        return _Arg;
    }

    /// <summary>
    /// Stores _This_arg in the tuple's first slot.
    /// </summary>
    internal static unsafe std.IndexTuple* InitIndexTupleFrom(std.IndexTuple* a, int* _This_arg) {
        *((long*)a) = (long)_This_arg;
        return a;
    }

    internal static unsafe std.IndexTuple* ForwardIndexTuple(std.IndexTuple* _Arg) {
        return _Arg;
    }

    internal static unsafe std.EntryCountPair** AddressOfEntryCountPointer(std.EntryCountPair** _Val) {
        return _Val;
    }

    internal static unsafe void* EntryCountPointerVoid(std.EntryCountPair** _It) {
        return (void*)_It;
    }

    internal static unsafe std.EntryCountVectorBase* ForwardEntryCountBaseRef(std.EntryCountVectorBase* _Val) {
        return _Val;
    }

    /// <summary>
    /// Same store as InitPairRefTuple; the exact-args tag is ignored.
    /// </summary>
    internal static unsafe std.PairRefTuple* InitPairRefTupleExact(std.PairRefTuple* a, std._Exact_args_t __unnamed000, int* _This_arg) {
        *((long*)a) = (long)_This_arg;
        return a;
    }

    internal static unsafe void* TupleArgsVoid(std.TupleArgs* _It) {
        return (void*)_It;
    }

    internal static unsafe std.EntryCountPair** ForwardEntryCountPointerArg(std.EntryCountPair** _Arg) {
        return _Arg;
    }

    /// <summary>
    /// Same store as InitIndexTuple; the exact-args tag is ignored.
    /// </summary>
    internal static unsafe std.IndexTuple* InitIndexTupleExact(std.IndexTuple* a, std._Exact_args_t __unnamed000, int* _This_arg) {
        *((long*)a) = (long)_This_arg;
        return a;
    }

    internal static unsafe std.NativeCopyable* InitCopyableExact(std.NativeCopyable* a, std._Exact_args_t A_0) {
        return a;
    }

    /// <summary>
    /// Stores _Arg in the first slot.
    /// </summary>
    internal static unsafe std.IndexRefTupleValue* InitIndexRefTupleValue(std.IndexRefTupleValue* a, int* _Arg) {
        *((long*)a) = (long)_Arg;
        return a;
    }

    /// <summary>
    /// Reads back the pointer stored by the InitPairRefTuple helpers.
    /// </summary>
    internal static unsafe int* PairRefTupleValue(std.PairRefTuple* _Tuple) {
        return *((int**)_Tuple);
    }

    /// <summary>
    /// Stores _Arg in the first slot.
    /// </summary>
    internal static unsafe std.IndexTupleValue* InitIndexTupleValue(std.IndexTupleValue* a, int* _Arg) {
        *((long*)a) = (long)_Arg;
        return a;
    }

    /// <summary>
    /// Reads back the pointer stored by the InitIndexTuple helpers.
    /// </summary>
    internal static unsafe int* IndexTupleItem(std.IndexTuple* _Tuple) {
        return *((int**)_Tuple);
    }

    internal static unsafe std.PairRefTuple* ForwardPairRefTupleArg(std.PairRefTuple* _Arg) {
        return _Arg;
    }

    internal static unsafe std.IndexTuple* ForwardIndexTupleArg(std.IndexTuple* _Arg) {
        return _Arg;
    }

    /// <summary>
    /// Returns mode 1 for any parser; the parser is not read.
    /// </summary>
    internal static unsafe int GetParserMode(TParser* a) {
        return 1;
    }

    internal static unsafe void* PlacementNew(ulong __unnamed000, void* _Where, PlacementScopeFour.__clr_placement_new_t __unnamed002) {
        return _Where;
    }

    /// <summary>
    /// Retargets the GCHandle already stored in a to t, replacing any earlier target; no new handle
    /// is made, so a must have gone through InitAceActionHandle first.
    /// </summary>
    [System.Security.SecurityCritical]
    [System.Diagnostics.DebuggerStepThrough]
    internal static unsafe AceActionHandle* SetAceAction(AceActionHandle* a, WeldeMex.Aceit.AceEngine.AceAction t) {
        System.IntPtr b = new System.IntPtr(*((long*)a));
        System.Runtime.InteropServices.GCHandle c = (System.Runtime.InteropServices.GCHandle)b;
        c.Target = (object)t;
        return a;
    }

    /// <summary>
    /// Frees the handle and zeroes the slot. A later Set or a second Release converts a zero IntPtr
    /// to a GCHandle, which throws InvalidOperationException.
    /// </summary>
    [System.Security.SecurityCritical]
    [System.Diagnostics.DebuggerStepThrough]
    internal static unsafe void ReleaseAceAction(AceActionHandle* a) {
        System.IntPtr b = new System.IntPtr(*((long*)a));
        System.Runtime.InteropServices.GCHandle c = (System.Runtime.InteropServices.GCHandle)b;
        c.Free();
        *((long*)a) = 0L;
    }

    /// <summary>
    /// Allocates a normal GCHandle with no target and stores it in the slot; a normal handle keeps
    /// any later target from being collected until Release frees it.
    /// </summary>
    [System.Diagnostics.DebuggerStepThrough]
    [System.Security.SecuritySafeCritical]
    internal static unsafe AceActionHandle* InitAceActionHandle(AceActionHandle* a) {
        System.IntPtr b = (System.IntPtr)System.Runtime.InteropServices.GCHandle.Alloc((object)null);
        *((long*)a) = b.ToInt64();
        return a;
    }

    /// <summary>
    /// Recovers the handle from the slot and casts its target: a null target gives null, and an
    /// object of another type throws InvalidCastException.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    internal static unsafe WeldeMex.Aceit.AceEngine.IActionable GetActionable(ActionableHandle* a) {
        System.IntPtr b = new System.IntPtr(*((long*)a));
        System.Runtime.InteropServices.GCHandle c = (System.Runtime.InteropServices.GCHandle)b;
        return (WeldeMex.Aceit.AceEngine.IActionable)c.Target;
    }

    /// <summary>
    /// Same lookup as GetActionable.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    internal static unsafe WeldeMex.Aceit.AceEngine.IActionable ReadActionable(ActionableHandle* a) {
        System.IntPtr b = new System.IntPtr(*((long*)a));
        System.Runtime.InteropServices.GCHandle c = (System.Runtime.InteropServices.GCHandle)b;
        return (WeldeMex.Aceit.AceEngine.IActionable)c.Target;
    }

    /// <summary>
    /// Retargets the existing handle to t; InitActionableHandle must have run first.
    /// </summary>
    [System.Security.SecurityCritical]
    [System.Diagnostics.DebuggerStepThrough]
    internal static unsafe ActionableHandle* SetActionable(ActionableHandle* a, WeldeMex.Aceit.AceEngine.IActionable t) {
        System.IntPtr b = new System.IntPtr(*((long*)a));
        System.Runtime.InteropServices.GCHandle c = (System.Runtime.InteropServices.GCHandle)b;
        c.Target = (object)t;
        return a;
    }

    /// <summary>
    /// Frees the handle and zeroes the slot, so the slot must not be read or released again until
    /// it is initialised anew.
    /// </summary>
    [System.Security.SecurityCritical]
    [System.Diagnostics.DebuggerStepThrough]
    internal static unsafe void ReleaseActionable(ActionableHandle* a) {
        System.IntPtr b = new System.IntPtr(*((long*)a));
        System.Runtime.InteropServices.GCHandle c = (System.Runtime.InteropServices.GCHandle)b;
        c.Free();
        *((long*)a) = 0L;
    }

    /// <summary>
    /// Allocates a normal GCHandle with no target for an actionable and stores it in the slot.
    /// </summary>
    [System.Diagnostics.DebuggerStepThrough]
    [System.Security.SecuritySafeCritical]
    internal static unsafe ActionableHandle* InitActionableHandle(ActionableHandle* a) {
        System.IntPtr b = (System.IntPtr)System.Runtime.InteropServices.GCHandle.Alloc((object)null);
        *((long*)a) = b.ToInt64();
        return a;
    }

    /// <summary>
    /// Casts the handle's target to the librarian; a null target gives null.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    internal static unsafe WeldeMex.Aceit.Librarian.AceitLibrarian GetLibrarian(LibrarianHandle* a) {
        System.IntPtr b = new System.IntPtr(*((long*)a));
        System.Runtime.InteropServices.GCHandle c = (System.Runtime.InteropServices.GCHandle)b;
        return (WeldeMex.Aceit.Librarian.AceitLibrarian)c.Target;
    }

    /// <summary>
    /// Retargets the existing handle to t; InitLibrarianHandle must have run first.
    /// </summary>
    [System.Security.SecurityCritical]
    [System.Diagnostics.DebuggerStepThrough]
    internal static unsafe LibrarianHandle* SetLibrarian(LibrarianHandle* a, WeldeMex.Aceit.Librarian.AceitLibrarian t) {
        System.IntPtr b = new System.IntPtr(*((long*)a));
        System.Runtime.InteropServices.GCHandle c = (System.Runtime.InteropServices.GCHandle)b;
        c.Target = (object)t;
        return a;
    }

    /// <summary>
    /// Frees the handle and zeroes the slot.
    /// </summary>
    [System.Security.SecurityCritical]
    [System.Diagnostics.DebuggerStepThrough]
    internal static unsafe void ReleaseLibrarian(LibrarianHandle* a) {
        System.IntPtr b = new System.IntPtr(*((long*)a));
        System.Runtime.InteropServices.GCHandle c = (System.Runtime.InteropServices.GCHandle)b;
        c.Free();
        *((long*)a) = 0L;
    }

    /// <summary>
    /// Allocates a normal GCHandle with no target for the librarian and stores it in the slot.
    /// </summary>
    [System.Diagnostics.DebuggerStepThrough]
    [System.Security.SecuritySafeCritical]
    internal static unsafe LibrarianHandle* InitLibrarianHandle(LibrarianHandle* a) {
        System.IntPtr b = (System.IntPtr)System.Runtime.InteropServices.GCHandle.Alloc((object)null);
        *((long*)a) = b.ToInt64();
        return a;
    }

    /// <summary>
    /// Casts the handle's target to the cache; a null target gives null.
    /// </summary>
    [System.Security.SecuritySafeCritical]
    internal static unsafe WeldeMex.Aceit.Librarian.Inflation.AppropriationCache GetContentsCache(AppropriationCacheHandle* a) {
        System.IntPtr b = new System.IntPtr(*((long*)a));
        System.Runtime.InteropServices.GCHandle c = (System.Runtime.InteropServices.GCHandle)b;
        return (WeldeMex.Aceit.Librarian.Inflation.AppropriationCache)c.Target;
    }

    /// <summary>
    /// Retargets the existing handle to t; InitContentsCacheHandle must have run first.
    /// </summary>
    [System.Diagnostics.DebuggerStepThrough]
    [System.Security.SecurityCritical]
    internal static unsafe AppropriationCacheHandle* SetContentsCache(AppropriationCacheHandle* a, WeldeMex.Aceit.Librarian.Inflation.AppropriationCache t) {
        System.IntPtr b = new System.IntPtr(*((long*)a));
        System.Runtime.InteropServices.GCHandle c = (System.Runtime.InteropServices.GCHandle)b;
        c.Target = (object)t;
        return a;
    }

    /// <summary>
    /// Frees the handle and zeroes the slot.
    /// </summary>
    [System.Diagnostics.DebuggerStepThrough]
    [System.Security.SecurityCritical]
    internal static unsafe void ReleaseContentsCache(AppropriationCacheHandle* a) {
        System.IntPtr b = new System.IntPtr(*((long*)a));
        System.Runtime.InteropServices.GCHandle c = (System.Runtime.InteropServices.GCHandle)b;
        c.Free();
        *((long*)a) = 0L;
    }

    /// <summary>
    /// Allocates a normal GCHandle with no target for the cache and stores it in the slot.
    /// </summary>
    [System.Diagnostics.DebuggerStepThrough]
    [System.Security.SecuritySafeCritical]
    internal static unsafe AppropriationCacheHandle* InitContentsCacheHandle(AppropriationCacheHandle* a) {
        System.IntPtr b = (System.IntPtr)System.Runtime.InteropServices.GCHandle.Alloc((object)null);
        *((long*)a) = b.ToInt64();
        return a;
    }

    /// <summary>
    /// 4611686018427387903 is the largest capacity whose size in four-byte ints fits in 64 bits; a
    /// larger request goes to ThrowIntBufferTooLong before ReallocateIntBuffer is reached.
    /// </summary>
    internal static unsafe void ReserveIntBuffer(std.NativeBuffer* a, ulong _Newcapacity) {
        if (_Newcapacity > 4611686018427387903UL) {
            ThrowIntBufferTooLong();
        }

        ReallocateIntBuffer(a, _Newcapacity);
    }

    /// <summary>
    /// Value-initialises _Count ints at _Dest through ValueConstructInts, with the buffer serving
    /// as allocator.
    /// </summary>
    internal static unsafe int* FillIntBuffer(std.NativeBuffer* a, int* _Dest, ulong _Count, std._Value_init_tag __unnamed002) {
        return ValueConstructInts(_Dest, _Count, (std.IntAllocator*)a);
    }

    /// <summary>
    /// Same guard for eight-byte doubles: 2305843009213693951 is the largest capacity whose byte
    /// size fits in 64 bits.
    /// </summary>
    internal static unsafe void ReserveDoubleVector(std.DoubleVector* a, ulong _Newcapacity) {
        if (_Newcapacity > 2305843009213693951UL) {
            ThrowDoubleVectorTooLong();
        }

        ReallocateDoubleVector(a, _Newcapacity);
    }

    /// <summary>
    /// Value-initialises _Count doubles at _Dest, with the vector serving as allocator.
    /// </summary>
    internal static unsafe double* FillDoubleVector(std.DoubleVector* a, double* _Dest, ulong _Count, std._Value_init_tag __unnamed002) {
        return ValueConstructDoubles(_Dest, _Count, (std.DoubleAllocator*)a);
    }

    internal static unsafe std.IntAllocator* ForwardIntAllocator(std.IntAllocator* _Arg) {
        return _Arg;
    }

    internal static unsafe std.DoubleAllocator* ForwardDoubleAllocator(std.DoubleAllocator* _Arg) {
        return _Arg;
    }

    /// <summary>
    /// Does nothing for any project year or table name.
    /// </summary>
    internal static unsafe void RefreshTable(TICEInflator* a, int ProjectYear, sbyte* TableName) {
    }

    /// <summary>
    /// Element _Pos lies _Pos*8 bytes past the address in the vector's first field, so position 3
    /// is 24 bytes in; there is no bounds check.
    /// </summary>
    internal static unsafe double* DoubleAt(std.DoubleVector* a, ulong _Pos) {
        return (double*)((long)(_Pos * 8UL) + *((long*)a));
    }

    /// <summary>
    /// Returns false whatever Purge is, and changes nothing.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool UpdateInflator(TICEInflator* a, [MarshalAs(UnmanagedType.U1)] bool Purge) {
        return false;
    }

    /// <summary>
    /// Assigns through the ItemCollection assignment and returns a for chaining.
    /// </summary>
    [System.Runtime.CompilerServices.SpecialName]
    internal static unsafe TTokenList* AssignTokenList(TTokenList* a, TTokenList* A_0) {
        AssignItemCollection((ItemCollection*)a, (ItemCollection*)A_0);
        return a;
    }

    /// <summary>
    /// Reads the validation range's first field as its variable web.
    /// </summary>
    internal static unsafe TVariableWeb* GetVariableWeb(ValidationRange* a) {
        return *((TVariableWeb**)a);
    }

    /// <summary>
    /// Copies the head's first field into iterator b and returns b.
    /// </summary>
    internal static unsafe std.ListIterator* ListHeadIterator(std.ListHead* a, std.ListIterator* b) {
        *((long*)b) = *((long*)a);
        return b;
    }

    /// <summary>
    /// Runs the token destructor, then frees the 128 bytes only when bit 0 of A_0 is set; with the
    /// bit clear the memory stays with the caller. The pointer is returned either way and must not
    /// be used after a freeing call.
    /// </summary>
    internal static unsafe void* DestroyToken(EQ_TOKEN* a, uint A_0) {
        DestructToken(a);
        if ((A_0 & 1U) != 0U) {
            delete((void*)a, 128ul);
        }

        return (void*)a;
    }

    /// <summary>
    /// When the function holds a delegate handle, that handle is freed and then its 8-byte holder
    /// is deleted; a null holder skips both.
    /// </summary>
    internal static unsafe void DestroySessionEventFunction(WeldeMex.Aceit.AceEngine.SessionEventFunction* a) {
        DelegateHandle* b = *((DelegateHandle**)a);
        if (b != null) {
            FreeDelegateHandle(b);
            delete((void*)b, 8UL);
        }
    }

    /// <summary>
    /// Same flag rule as DestroyToken: the delegate handle is always freed, but its 8 bytes are
    /// deleted only when bit 0 of A_0 is set.
    /// </summary>
    internal static unsafe void* DeleteDelegateHandle(DelegateHandle* a, uint A_0) {
        FreeDelegateHandle(a);
        if ((A_0 & 1U) != 0U) {
            delete((void*)a, 8UL);
        }

        return (void*)a;
    }

    /// <summary>
    /// Returns true for any count without updating anything.
    /// </summary>
    [return: MarshalAs(UnmanagedType.U1)]
    internal static unsafe bool AdvanceProgress(TExecutiveProgressDialog* a, uint count) {
        return true;
    }

    /// <summary>
    /// The new status is ignored.
    /// </summary>
    internal static unsafe void SetStatus(TExecutiveProgressDialog* a, TICE.TEngineStatus NewStatus) {
    }

    #endregion
}
