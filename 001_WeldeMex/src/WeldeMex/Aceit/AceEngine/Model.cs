/*
 * Presents a native item manager as a 1-based collection of Row wrappers. Edits (insert, remove,
 * move, indent, row states), upgrade row mapping and column queries are all handed to Module1
 * functions on m_Items, and each call ends with GC.KeepAlive so the wrapper outlives the native
 * call. Block operations first pass the caller's row groups through GetSortedBlocks, which merges
 * groups sharing a lowest row and orders them ascending. They then make one native call per merged
 * group and report whether any call returned true. Iterator walks the same 1-based positions and
 * builds a new Row on each Current read.
 */
#region Using Directives

using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.InteropServices;

#endregion

namespace WeldeMex.Aceit.AceEngine;

public partial class Model : NativeStateNotifier, ICollection, IDisposable
{
	public partial class Iterator : IEnumerator, IDisposable
	{
		private long m_CreateTime;

		/// <summary>
		/// Record array whose first 8 bytes hold the item manager pointer; Current reads the
		/// pointer through that cast.
		/// </summary>
		private unsafe RawRecordAr* m_Items;

		/// <summary>
		/// Positions are 1-based; at 0 or below, Current throws.
		/// </summary>
		private int m_Position;

		public virtual unsafe object Current
		{
			get
			{
				int position;
				RawRecordAr* items = m_Items;
				// Valid only when the manager pointer is set and 1 <= position <= the item count.
				// The count is re-read on each access, so rows removed after the iterator began
				// make Current throw rather than read past the end.
				if (0L != *(long*)items && m_Position >= 1)
				{
					TItemManager* val = *(TItemManager**)items;
					position = m_Position;
					if (position <= Module1.ItemCountLocal(val))
					{
						object result = new Row(Module1.ItemLocal(*(TItemManager**)m_Items, position));
						GC.KeepAlive(this);
						return result;
					}
				}
				throw new InvalidOperationException("Enumerator extends beyond available session items.");
			}
			// Assignments are ignored.
			set
			{
			}
		}

		protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool ExplicitDispose)
		{
			if (ExplicitDispose)
			{
				DeleteManaged();
			}
		}

		public void Dispose()
		{
			Dispose(ExplicitDispose: true);
			GC.SuppressFinalize(this);
		}
	}

	private unsafe TItemManager* m_Items;

	private DocumentManager m_DocumentManager;

	/// <summary>
	/// Merges blocks keyed by their lowest row: {5,3,4}, {3,9} and {10} become 3 -&gt; {3,4,5,9}
	/// and 10 -&gt; {10}. Duplicate rows collapse because each block goes into a SortedSet, and the
	/// SortedDictionary yields groups in ascending start order.
	/// </summary>
	private SortedDictionary<int, SortedSet<int>> GetSortedBlocks(IEnumerable<IEnumerable<int>> Blocks)
	{
		SortedDictionary<int, SortedSet<int>> sortedDictionary = new SortedDictionary<int, SortedSet<int>>();
		using IEnumerator<IEnumerable<int>> enumerator = Blocks.GetEnumerator();
		while (enumerator.MoveNext())
		{
			SortedSet<int> sortedSet = new SortedSet<int>(enumerator.Current);
			int key = sortedSet.Min;
			if (!sortedDictionary.ContainsKey(key))
			{
				sortedDictionary.Add(key, sortedSet);
				continue;
			}
			foreach (int item in sortedSet)
			{
				sortedDictionary[key].Add(item);
			}
		}
		return sortedDictionary;
	}

	public virtual unsafe int Count
	{
		get
		{
			// Read from the native manager each time, not cached.
			int result = Module1.ItemCountLocal(m_Items);
			GC.KeepAlive(this);
			return result;
		}
	}

	public unsafe int LastRowNumber
	{
		get
		{
			int result = Module1.LastItemNumberLocal(m_Items);
			GC.KeepAlive(this);
			return result;
		}
	}

	public virtual bool IsSynchronized
	{
		[return: MarshalAs(UnmanagedType.U1)]
		get
		{
			return false;
		}
	}

	public virtual object SyncRoot => this;

	public virtual unsafe void CopyTo(Array myArr, int index)
	{
		// Native positions start at 1, and the bound is re-read each pass. A null item is skipped
		// without advancing index, so rows land packed: if item 2 is null and index starts at 0,
		// items 1 and 3 go to slots 0 and 1.
		int num = 1;
		if (1 <= Module1.ItemCountLocal(m_Items))
		{
			do
			{
				TItem* ptr = Module1.ItemLocal(m_Items, num);
				if (ptr != null)
				{
					myArr.SetValue(new Row(ptr), index);
					index++;
				}
				num++;
			}
			while (num <= Module1.ItemCountLocal(m_Items));
		}
		GC.KeepAlive(this);
	}

	public unsafe Row this[int Index]
	{
		get
		{
			TItemManager* items = m_Items;
			// A missing manager or an empty slot at Index gives null, not an exception.
			if (items == null)
			{
				return null;
			}
			TItem* ptr = Module1.ItemLocal(items, Index);
			if (ptr == null)
			{
				GC.KeepAlive(this);
				return null;
			}
			GC.KeepAlive(this);
			return new Row(ptr);
		}
	}

	[return: MarshalAs(UnmanagedType.U1)]
	public bool InsertAt(int InsertionPoint, int NumItemsToAdd)
	{
		return InsertAt(InsertionPoint, NumItemsToAdd, null);
	}

	public Row InsertNew(int InsertionPoint, int Count, [MarshalAs(UnmanagedType.U1)] bool Above)
	{
		return InsertNew(InsertionPoint, Count, Above, null);
	}

	[return: MarshalAs(UnmanagedType.U1)]
	public unsafe bool RemoveAt(int FirstItemPosition, int NumItemsToRemove)
	{
		bool result = Module1.RemoveAtLocal(m_Items, FirstItemPosition, NumItemsToRemove);
		GC.KeepAlive(this);
		return result;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	public bool MoveAt(int FirstItemPosition, int NumItems, int InsertionPoint)
	{
		return MoveAt(FirstItemPosition, NumItems, InsertionPoint, null);
	}

	[return: MarshalAs(UnmanagedType.U1)]
	public unsafe bool IndentAt(int FirstItemPosition, int NumItems, int DeltaIndent)
	{
		bool result = Module1.IndentAtLocal(m_Items, FirstItemPosition, NumItems, DeltaIndent);
		GC.KeepAlive(this);
		return result;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	public unsafe bool IndentBlocks(IEnumerable<IEnumerable<int>> Blocks, int DeltaIndent)
	{
		// Each merged group is passed as its lowest row and its size: {3,4,5,9} becomes start 3,
		// count 4.
		SortedDictionary<int, SortedSet<int>> sortedBlocks = GetSortedBlocks(Blocks);
		bool flag = false;
		foreach (SortedSet<int> value in sortedBlocks.Values)
		{
			int min = value.Min;
			int count = value.Count;
			// The native call is on the left of || so it runs for every group even after an
			// earlier one returned true; the result is true if any call returned true.
			flag = Module1.IndentAtLocal(m_Items, min, count, DeltaIndent) || flag;
		}
		GC.KeepAlive(this);
		return flag;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	public unsafe bool ToggleRowStateBlocks(IEnumerable<IEnumerable<int>> Blocks, Row.StateType StateType)
	{
		SortedDictionary<int, SortedSet<int>> sortedBlocks = GetSortedBlocks(Blocks);
		bool flag = false;
		foreach (SortedSet<int> value in sortedBlocks.Values)
		{
			int min = value.Min;
			int count = value.Count;
			// StateType is cast straight to the native item type, so the two enums must keep
			// matching numeric values.
			flag = Module1.ToggleRowStateLocal(m_Items, min, count, (TItem.TItemType)StateType) || flag;
		}
		GC.KeepAlive(this);
		return flag;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	public unsafe bool SetRowStateBlocks(IEnumerable<IEnumerable<int>> Blocks, Row.StateType StateType, [MarshalAs(UnmanagedType.U1)] bool IsInState)
	{
		SortedDictionary<int, SortedSet<int>> sortedBlocks = GetSortedBlocks(Blocks);
		bool flag = false;
		foreach (SortedSet<int> value in sortedBlocks.Values)
		{
			int min = value.Min;
			int count = value.Count;
			flag = Module1.SetRowStateLocal(m_Items, min, count, (TItem.TItemType)StateType, IsInState) || flag;
		}
		GC.KeepAlive(this);
		return flag;
	}

	public unsafe void BuildRootItems()
	{
		Module1.RootItemBuild(m_Items);
		GC.KeepAlive(this);
	}

	public unsafe int GetUpgradeRowIndex(int OldRowIndex)
	{
		int result = Module1.UpgradedRowIndex(m_Items, OldRowIndex);
		GC.KeepAlive(this);
		return result;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	public unsafe bool HasUpgradeMovedRows()
	{
		bool result = Module1.AreUpgradeRowsMoved(m_Items);
		GC.KeepAlive(this);
		return result;
	}

	public unsafe int GetRiskRowCount()
	{
		int result = Module1.CountOfRiskRows(m_Items);
		GC.KeepAlive(this);
		return result;
	}

	public unsafe List<string> GetColumnContent(int ColRef, [MarshalAs(UnmanagedType.U1)] bool SkipComments)
	{
		// Covers every row from 1 to the current count.
		List<string> columnContent = GetColumnContent(ColRef, 1, Module1.ItemCountLocal(m_Items), SkipComments);
		GC.KeepAlive(this);
		return columnContent;
	}

	public unsafe int GetFYFromColumnID(int ColumnID)
	{
		int result = Module1.LocalModelFYFromColumnID(m_Items, ColumnID);
		GC.KeepAlive(this);
		return result;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	public unsafe bool IsColumnEmpty(int colRef, [Optional][MarshalAs(UnmanagedType.U1)] bool SkipComments)
	{
		// Null items are passed over; with no items at all, the column counts as empty and the
		// method returns true.
		int num = 1;
		while (num <= Count)
		{
			TItem* ptr = Module1.ItemLocal(m_Items, num);
			// The column is reported non-empty at the first row whose LocalItemContent check is
			// false, unless SkipComments is set and that row is a comment.
			if (ptr != null && !Module1.LocalItemContent(ptr, colRef) && (!SkipComments || !Module1.LocalItemIsComment(ptr)))
			{
				return false;
			}
			num++;
		}
		GC.KeepAlive(this);
		return true;
	}

	[return: MarshalAs(UnmanagedType.U1)]
	public static bool AcceptsEquations(int attributeID)
	{
		// Static: depends only on the attribute ID, not on any model instance.
		return Module1.LocalModelAcceptsEquations(attributeID);
	}

	[return: MarshalAs(UnmanagedType.U1)]
	public static bool AcceptsVariables(int attributeID)
	{
		return Module1.LocalModelAcceptsVariables(attributeID);
	}

	protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool ExplicitDispose)
	{
		if (ExplicitDispose)
		{
			DeleteManaged();
		}
	}

	public void Dispose()
	{
		Dispose(ExplicitDispose: true);
		GC.SuppressFinalize(this);
	}
}
