// Stand-in for the native ACE engine's types (not in the tree): opaque native blocks whose contents only the
// native stand-in (NativeStandIn.cs) reads. One 8-byte slot each: the engine stand-in keeps a handle to a managed object there.
using System.Runtime.InteropServices;

[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct AccessCollection
{
	private long m_Storage;
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct const_iterator
	{
		private long m_Storage;
	}
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct AceActionHandle
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ActionableHandle
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct AllocBase
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct AllocatorBase
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct AnsiString
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct AppropriationCacheHandle
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ArgBox
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ArgHolder
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ArgHolderBase
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct BufferHolder
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct CaseAllocator
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct CaseIterator
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct CaseIteratorBase
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct CaseListHead
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct CaseRef
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct CaseSource
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct CellStyleRef
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ChartAnchor
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ChoiceItemAllocator
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ChoiceItemConstIterator
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ChoiceItemIterator
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ChoiceItemValue
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ChoiceItemVector
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ChoiceItemVectorData
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ColumnAllocator
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ColumnConstIterator
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ColumnHeadBase
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ColumnIterator
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ColumnIteratorBase
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ColumnRef
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ColumnSource
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ColumnSpan
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ColumnValue
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ColumnVector
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ColumnVectorData
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ConfigFunctionAllocator
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ConfigFunctionVector
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ConfigFunctionVectorData
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ContainerBase
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ContainerHead
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct CopyMarker
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct DelegateHandle
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct DocumentSource
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct DoubleValueHolder
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct DrawingAnchor
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct EQ_TOKEN
{
	private long m_Storage;
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TMSTokenRefList
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TTokenRefList
	{
		private long m_Storage;
	}
	public enum TType
	{
	}
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ElementBufferHolder
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ElementConstIterator
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ElementIterator
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ElementValue
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ElementVectorBase
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ElementVectorData
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct FilterRange
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct FormulaRef
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct GCHandleSlot
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct GcHandleHolder
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct GridPoint
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct HyperlinkRef
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct InflationTableVec
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct IntList
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct IntListAllocator
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct IntListNode
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct IntListValue
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ItemAllocator
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ItemAllocatorSource
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ItemCollection
{
	private long m_Storage;
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct const_iterator
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct iterator
	{
		private long m_Storage;
	}
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ItemIterator
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ItemIteratorSource
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ItemList
{
	private long m_Storage;
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct _Copy_tag
	{
		private long m_Storage;
	}
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ItemListData
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ItemListOwner
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ItemRef
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ItemValueHolder
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ItemValueSource
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct IteratorProxy
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct KeyCollection
{
	private long m_Storage;
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct const_iterator
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct iterator
	{
		private long m_Storage;
	}
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct KeyValueCollection
{
	private long m_Storage;
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct const_iterator
	{
		private long m_Storage;
	}
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct LC_INFO
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct LanguageSupport
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct LibrarianHandle
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ListHead
{
	private long m_Storage;
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct _Copy_tag
	{
		private long m_Storage;
	}
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ListItemNode
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ListItemValue
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ListIterator
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ListNode
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct MergedRegion
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct MilestoneAllocator
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct MilestoneAllocatorSource
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct MilestoneIterator
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct MilestoneList
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct NameCollection
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct NamedRangeRef
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct NativeBaseObject
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct NativeHandleObject
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct NativeItemCollection
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct NativeItemList
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct NativeItemSequence
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct NodeAllocator
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct NodeAllocatorBase
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct NodeAllocatorSource
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct NodeConstIterator
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct NodeHeadPointer
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct NodeIterator
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct NodeIteratorBase
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct NodeList
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct NodeListData
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct NodePointer
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct NodeRef
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct PlacementScopeFour
{
	private long m_Storage;
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct __clr_placement_new_t
	{
		private long m_Storage;
	}
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct PlacementScopeOne
{
	private long m_Storage;
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct __clr_placement_new_t
	{
		private long m_Storage;
	}
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct PlacementScopeThree
{
	private long m_Storage;
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct __clr_placement_new_t
	{
		private long m_Storage;
	}
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct PlacementScopeTwo
{
	private long m_Storage;
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct __clr_placement_new_t
	{
		private long m_Storage;
	}
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct PlacementTagScopeA
{
	private long m_Storage;
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct __clr_placement_new_t
	{
		private long m_Storage;
	}
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct PlacementTagScopeB
{
	private long m_Storage;
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct __clr_placement_new_t
	{
		private long m_Storage;
	}
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct PlacementTagScopeC
{
	private long m_Storage;
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct __clr_placement_new_t
	{
		private long m_Storage;
	}
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct PlacementTagScopeD
{
	private long m_Storage;
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct __clr_placement_new_t
	{
		private long m_Storage;
	}
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct PlacementTagScopeE
{
	private long m_Storage;
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct __clr_placement_new_t
	{
		private long m_Storage;
	}
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct PrintArea
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ProfileAllocator
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ProfileAllocatorSource
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ProfileContainer
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ProfileNode
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ProfileRef
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ProxyBase
{
	private long m_Storage;
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct _Bxty
	{
		private long m_Storage;
	}
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct RawRecordAa
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct RawRecordAb
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct RawRecordAc
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct RawRecordAd
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct RawRecordAe
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct RawRecordAf
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct RawRecordAg
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct RawRecordAh
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct RawRecordAi
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct RawRecordAj
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct RawRecordAk
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct RawRecordAl
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct RawRecordAm
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct RawRecordAn
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct RawRecordAo
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct RawRecordAp
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct RawRecordAq
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct RawRecordAr
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct RawRecordAs
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct RawRecordAt
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct RawRecordAu
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct RawRecordAv
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct RawRecordAw
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct RawRecordAx
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct RawRecordAy
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct RawRecordAz
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct RawRecordBa
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct RawRecordBb
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct RawRecordZ
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct RecordCollection
{
	private long m_Storage;
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct const_iterator
	{
		private long m_Storage;
	}
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ReferenceAllocator
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ReferenceAllocatorSource
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ReferenceBufferHolder
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ReferenceConstIterator
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ReferenceIterator
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ReferenceVector
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct SheetCellRange
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct SheetEvents
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct SheetRowRange
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct SheetSize
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TActivityDirector
{
	private long m_Storage;
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TAction
	{
		private long m_Storage;
	}
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TCalcEngine
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TCase
{
	private long m_Storage;
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TEntry
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct iterator
	{
		private long m_Storage;
	}
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TCaseManager
{
	private long m_Storage;
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TCaseList
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TOrderedCaseList
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TOrderedIDList
	{
		private long m_Storage;
	}
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TCaseResults
{
	private long m_Storage;
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct iterator
	{
		private long m_Storage;
	}
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TChoiceItem
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TColumn
{
	private long m_Storage;
	public enum TContent
	{
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TModifyAction
	{
		private long m_Storage;
	}
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TColumnManager
{
	private long m_Storage;
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct DeprecatedColumn
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TList
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct nocase_compare
	{
		private long m_Storage;
	}
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TCompatibilityError
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TConfigFunctionList
{
	private long m_Storage;
	public enum TConfigFunction
	{
	}
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TConfigManager
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TDetailedRowBreakdown
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TDocumentManager
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TDynamicEquation
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TDynamicEquationList
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TError
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TErrorList
{
	private long m_Storage;
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TErrorSet
	{
		private long m_Storage;
	}
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TExecutiveProgressDialog
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TICE
{
	private long m_Storage;
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TEngineStatus
	{
		private long m_Storage;
	}
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TICEInflator
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TIceCaivOptions
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TInflateFunction
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TItem
{
	private long m_Storage;
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TCell
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TCellList
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TParameterMap
	{
		private long m_Storage;
	}
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TItemManager
{
	private long m_Storage;
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TPasteRowsAction
	{
		private long m_Storage;
	}
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TMSProfile
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TMSProfileList
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TMatrix
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TMatrixList
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TMilestone
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TMilestoneDates
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TModelProperties
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TOffSheetObjectList
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TParser
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TRandomSeedList
{
	private long m_Storage;
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TNamedSeed
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TNamedSeedList
	{
		private long m_Storage;
	}
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TReference
{
	private long m_Storage;
	public enum TTypeEnum
	{ ttMatrix, ttPressProfile, ttRisk,
	}
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TResults
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TResultsManager
{
	private long m_Storage;
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct iterator
	{
		private long m_Storage;
	}
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TRiskCDFEntry
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TRiskGroup
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TRiskParameter
{
	private long m_Storage;
	// The wrappers cast these to and from RiskParameter.KindOfEnum and PresetEnum by value, so
	// the names they use carry those numbers.
	public enum TKindOf
	{ pdf_form_kind = 1, low_value_kind = 10, low_relative_pe_kind, low_percentile_kind, high_value_kind, high_relative_pe_kind, high_percentile_kind, reference_kind = 26, kpIsDiscrete = 33, Preset = 38, kldPlace, kldCorrMatrix,
	}
	public enum TPreset
	{ pn_no_pn = 0, pe_low = 4, pe_high = 5, ppYesPreset = 13, ppNoPreset = 14, pn_risk = 29, pn_discrete = 30, KindA, kpSummer, kpCustom,
	}
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TRiskRow
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TRiskSpecList
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TRiskSpecification
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TRowFormat
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TSection
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TSectionArray
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TSessionActivities
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TSmartRowFormat
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TSunkRow
{
	private long m_Storage;
	public enum TotalType
	{
	}
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TTag
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TTagManager
{
	private long m_Storage;
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TTaggedItem
	{
		private long m_Storage;
	}
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TTokenList
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TValidationErrorLogger
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TVariableWeb
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TaggedItemIterator
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TaggedItemRef
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TaggedItemSource
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ThGcHandleHolder
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TreeHead
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TreeHeadRef
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TreeIterator
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TreeNode
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TreeNodeList
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TreeSetBase
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ValidationRange
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ValueCollection
{
	private long m_Storage;
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct const_iterator
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct iterator
	{
		private long m_Storage;
	}
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct VectorLink
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct VersionedSource
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ViewportRect
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct XmlCollection
{
	private long m_Storage;
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct const_iterator
	{
		private long m_Storage;
	}
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct _Container_base0
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct _Exact_args_t
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct _Fake_allocator
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct _Fake_proxy_ptr_impl
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct _Iterator_base0
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct _One_then_variadic_args_t
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct _Zero_then_variadic_args_t
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct acc
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct amf
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct amh
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ami
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct amj
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct amm
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct amo
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ams
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct anj
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ax
{
	private long m_Storage;
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct __clr_placement_new_t
	{
		private long m_Storage;
	}
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ea
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct f
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct h
{
	private long m_Storage;
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct __clr_placement_new_t
	{
		private long m_Storage;
	}
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct hash_iterator
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct i
{
	private long m_Storage;
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct __clr_placement_new_t
	{
		private long m_Storage;
	}
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct mb
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct mc
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct pr
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct rk
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct rl
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ro
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct rr
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct simple_int_hash
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct u
{
	private long m_Storage;
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct __clr_placement_new_t
	{
		private long m_Storage;
	}
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct zl
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TChunk
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct IteratorProxyBase
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct AbilityCollection
{
	private long m_Storage;
}
[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct aab
{
	private long m_Storage;
}

namespace std
{
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct EntryCountTableBase
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct adv
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct abc
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ArgBox
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct CaseAllocator
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct CaseIteratorBase
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct CaseListHead
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct CaseRef
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct CaseSource
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ColumnHeadBase
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ColumnIteratorBase
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ColumnRef
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ColumnSource
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ContainerBase2
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ContainerHead
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct DoubleAllocator
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct DoubleVector
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct EntryAllocator
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct EntryCountAllocator
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct EntryCountArgs
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct EntryCountList
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct EntryCountPair
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct EntryCountTable
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct EntryCountVector
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct EntryCountVectorBase
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct EntryCountVectorPair
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct EntryVector
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct EntryVectorPair
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct EntryVectorPointer
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ExceptionBase
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ForwardedItem
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct IdListBase
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct IndexRefTupleValue
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct IndexTuple
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct IndexTupleValue
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct InflationTableVec
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct IntAllocator
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ItemRef
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ListHead
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ListIterator
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ListNode
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct MilestoneIterator
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct NativeCopyable
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct NativeItemCursor
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct NativeItemListCursor
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct NativeItemSequenceCursor
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct NodeAllocator
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct NodeAllocatorBase
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct NodeHeadPointer
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct NodeIterator
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct NodeIteratorBase
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct NodeList
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct NodePointer
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct NodeRef
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct PairRefTuple
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ProfileContainer
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ProfileRef
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TagAllocator
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TagConstIterator
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TagIterator
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TagVector
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TagVectorPair
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TagVectorPointer
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TaggedItemAllocator
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TaggedItemRef
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TaggedItemSource
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TaggedItemVectorPair
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TaggedItemVectorPointer
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TreeIterator
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct TupleArgs
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ValueRef
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct _Container_base0
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct _Equal_allocators
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct _Exact_args_t
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct _Iterator_base0
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct _Value_init_tag
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct aaq
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct aar
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct aas
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct aat
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct aau
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct aav
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct aaw
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct aax
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct aaz
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct abb
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct abd
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct abe
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct abf
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct abg
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct abi
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct abj
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct abm
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct abo
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct abp
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct abt
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct abu
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct abv
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct abw
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct abx
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct aby
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct abz
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct aca
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ace
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct acf
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct acg
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ach
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct aci
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ack
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct acm
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct acn
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct acp
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct acq
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct acs
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct acu
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct acw
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct acx
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct acy
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct acz
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ada
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct adb
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct adc
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct adf
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct adh
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct adi
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct adq
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ads
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct adt
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct adz
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct chrono
	{
		private long m_Storage;
		[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ChronoValue
		{
			private long m_Storage;
		}
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct exception_ptr
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ko
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct kt
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct kw
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct lm
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct my
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct na
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct nb
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct nc
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct nd
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ne
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct nf
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ng
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct nh
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ni
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct nj
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct nk
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct nl
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct nm
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct np
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct nq
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct nr
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct nu
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct nw
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct nx
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ny
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct nz
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct oa
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ob
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct oc
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ol
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct om
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct pb
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct pc
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct pe
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct pg
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ph
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct pi
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct piecewise_construct_t
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct pk
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct pl
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct pm
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct po
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ps
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct pt
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct px
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct py
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct qc
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct qq
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct qr
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct qs
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct qu
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct qw
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct qx
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct qy
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct qz
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct rb
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct rc
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct rd
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct rg
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct rk
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct rl
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct rm
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ro
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct rp
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct rq
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct rr
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct rx
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct rz
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct sa
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct sb
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct sf
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct sg
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct sh
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct si
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct sj
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct sk
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct ue
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct vt
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct wv
	{
		private long m_Storage;
	}
	[StructLayout(LayoutKind.Sequential, Size = 8)] public partial struct xs
	{
		private long m_Storage;
	}
}
[System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Sequential, Size = 8)] public partial struct Progress { private long m_Storage; }

namespace WeldeMex.Aceit.AceEngine
{
	[StructLayout(LayoutKind.Sequential, Size = 64)] public partial struct SessionEventFunction
	{
		private long m_Storage;
	}

	/// <summary>Base of the wrappers that own a native resource.</summary>
	public class NativeResource
	{
	}
}
