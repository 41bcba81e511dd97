using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Melnoro.PlugIn;
using Melnoro.PlugIn.Forms;
using System.Collections.Generic;
using Melnoro.Util;

namespace Melnoro.PlugIn.ComponentModel
{
	/// <summary>
	/// Grid that takes dropped text: onto a cell it fills or appends from that row downward, onto
	/// empty space it adds one row per dropped line. Delete removes fully selected rows through the
	/// bound list.
	/// </summary>
	public class BoundDropGrid : DataGridView
	{

		protected Font dragDropHintFont;
		protected static readonly Color dragDropColor = LANVEMEXColor.Drop;

		private Type dataSourceType;
		private IBindingList bindingList;

		private ModelCenter.IModelCenter mc;

		public BoundDropGrid()
		{
			LoadDefaultProperties();
		}

		public ModelCenter.IModelCenter MC
		{
			get { return mc; }
			set { mc = value;  }
		}

		public void LoadDefaultProperties()
		{
			AllowDrop = true;

			dragDropHintFont = new Font(
				Font,
				FontStyle.Italic);

			RowHeadersVisible = false;
			SelectionMode = DataGridViewSelectionMode.CellSelect;
			BackgroundColor = SystemColors.Window;
			CellBorderStyle = DataGridViewCellBorderStyle.None;
		}

		protected override void OnCellFormatting(DataGridViewCellFormattingEventArgs e)
		{
			// Null cells show in the italic grey hint font, so the hint style follows the value
			// and not the row.
			if (e.Value == null)
			{
				e.CellStyle.Font = dragDropHintFont;
				e.CellStyle.ForeColor = SystemColors.GrayText;
			}
			else
			{
				e.CellStyle.Font = Font;
				e.CellStyle.ForeColor = SystemColors.ControlText;
			}

			base.OnCellFormatting(e);
		}

		protected override void OnDragDrop(DragEventArgs e)
		{
			// Clears the drag highlight first, so it is gone even when the drop is then ignored.
			ResetBackground();

			if (bindingList == null)
			{
				return;
			}

			if (!e.Data.GetDataPresent(DataFormats.Text))
			{
				e.Effect = DragDropEffects.None;
				return;
			}

			// Each line of the dropped text becomes one item, so a three-line drop on row 2 writes
			// rows 2, 3 and 4.
			string[] items = e.Data.GetData(DataFormats.Text).ToString().Split('\n');

			Point p = PointToClient(new Point(e.X, e.Y));

			DataGridView.HitTestInfo hit = HitTest(p.X, p.Y);

			bool isCell = (hit.Type == DataGridViewHitTestType.Cell);
			bool isNone = (hit.Type == DataGridViewHitTestType.None);
			

			if ( isCell || isNone)
			{
				int offset = -1;

				foreach (string item in items)
				{
					offset++;

					if (isCell)
					{
						// Rows below the hit row are reached by offset. A drop with more lines
						// than there are rows below the hit row indexes past the grid.
						object origObject = this[hit.ColumnIndex, hit.RowIndex + offset].Value;
						string origStr = string.Empty;
						string newStr = string.Empty;

						if (origObject != null)
						{
							origStr = origObject.ToString();						}
							
						if (!string.IsNullOrEmpty(origStr))
						{
							// Equation cells keep their text and gain the term, so "a" plus a drop
							// of "b" gives "a + b". Other columns are overwritten.
							if (this.Columns[hit.ColumnIndex] is BoundDropGridEquationColumn)
							{
								newStr = origStr + " + " + item;
							}
							else
							{
								// For non equation columns just replace the first selected cell and
								// clear the rest.
								newStr = item;
							}
						}
						else
						{
							// if there is no value for this result, add it
							newStr = item;
						}

						// Writing into the placeholder new row first needs a real list item behind
						// it.
						if (Rows[hit.RowIndex + offset].IsNewRow)
						{
							bindingList.AddNew();
						}

                        this[hit.ColumnIndex, hit.RowIndex + offset].Value = newStr;
					}
					else if (isNone)
					{
						bindingList.AddNew();

						// After AddNew the last grid row is the new placeholder, so the added item
						// sits at RowCount - 2. With only one row it sits at index 0.
						if (RowCount > 1)
						{
							this[0, RowCount-2].Value = item;
						}
						else
						{
							this[0, 0].Value = item;
						}

					}

					
				}
			}

			base.OnDragDrop(e);

			Focus();
		}

		protected override void OnKeyDown(KeyEventArgs e)
		{
			// Deletion by the binding list is triggered by a specific keydown and not the OnDeleted event
			// since there appear to be various threading issues where additional OnDeleted events are
			// fired when text is entered in a textbox editor.  This has created problems for both:
			// 1) LANVEMEX templates
			// 2) In the System Tool: CouplingSolution and Phases in a System.
			// Alternative versions of this deletion code appear in: LANVEMEX, ApplicationControl, and ConfigurationControl
			// Therefore, if you adjust the behavior and deletion listeners in one place, it may also need to
			// be applied elsewhere.

			if (e.KeyCode == Keys.Delete && !IsCurrentCellInEditMode)
			{
				// This applies to a BindingList<T> object, so we have to delete the last list item first in order
				// to avoid having the list re-shuffle FIFO.  The sort is also important, as sometimes users will
				// de-select and then re-select the cells in a grid, resulting in orders other than top-to-bottom.
				SortedDictionary<int, int> deleteOrder = new SortedDictionary<int, int>();
				// Rows are keyed by index, so a row with several selected cells is queued once,
				// and the placeholder row is never queued.
				foreach (DataGridViewCell cell in SelectedCells)
				{
					if (!Rows[cell.RowIndex].IsNewRow && !deleteOrder.ContainsKey(cell.RowIndex))
					{
						if (cell.ColumnIndex == 0)
						{
							deleteOrder.Add(cell.RowIndex, 0);
						}
						else // only add if all columns are selected on that row.
						{
							int selectedCount = 0;
							foreach (DataGridViewCell rowCell in Rows[cell.RowIndex].Cells)
							{
								if (rowCell.Selected)
								{
									selectedCount++;
								}
							}
							// A row selected from any column other than 0 is queued only when all
							// its cells are selected.
							if (selectedCount == ColumnCount)
							{
								deleteOrder.Add(cell.RowIndex,0);
							}
						}
					}
				}

				// Now that we have the rows in order, reverse our stacking order
				Stack<int> indices = new Stack<int>();
				foreach(KeyValuePair<int,int> pair in deleteOrder)
				{
					// The sorted keys come out ascending, so the stack pops them descending.
					// Removing from the bottom up keeps the lower indices valid: rows 1 and 3 are
					// removed as 3, then 1.
					indices.Push(pair.Key);
				}
				// Now remove each row that got selected
				foreach (int rowIndex in indices)
				{
					bindingList.RemoveAt(rowIndex);
				}

				// The key is marked handled only when at least one row was removed, so a Delete
				// with no full rows still reaches the base grid.
				e.Handled = indices.Count > 0;
			}
			base.OnKeyDown(e);
		}

		private void ResetBackground()
		{
			BackgroundColor = DefaultCellStyle.BackColor;

			// Reset all formatted cells
			for (int col = 0; col < ColumnCount; col++)
			{
				for (int row = 0; row < RowCount; row++)
				{
                    this[col, row].Style.BackColor = DefaultCellStyle.BackColor;
				}
			}
		}

		protected override void OnDragLeave(EventArgs e)
		{
			ResetBackground();

			base.OnDragLeave(e);
		}

		protected override void OnDragOver(DragEventArgs e)
		{
			if (!e.Data.GetDataPresent(DataFormats.Text))
			{
				e.Effect = DragDropEffects.None;
			}
			else
			{
				Point p = PointToClient(new Point(e.X, e.Y));
				DataGridView.HitTestInfo hit = HitTest(p.X, p.Y);

				ResetBackground();

				// Only a cell or the empty area accepts a copy, matching the two cases OnDragDrop
				// handles. Headers and scroll bars refuse the drop.
				if (hit.Type == DataGridViewHitTestType.Cell)
				{
					e.Effect = DragDropEffects.Copy;
                    this[hit.ColumnIndex, hit.RowIndex].Style.BackColor = dragDropColor;
				}
				else if (hit.Type == DataGridViewHitTestType.None)
				{
					e.Effect = DragDropEffects.Copy;
					BackgroundColor = dragDropColor;
				}
				else
				{
					e.Effect = DragDropEffects.None;
				}
			}

			base.OnDragOver(e);
		}

		/// <summary>
		/// Keeps the untyped list for row edits and the item type so AddingNew can build new items
		/// through the parameterless constructor.
		/// </summary>
		public void SetBindingList<X>(BindingList<X> bindingList) where X : PlugInDataSource, new()
		{
			this.bindingList = bindingList;

			bindingList.AddingNew += new System.ComponentModel.AddingNewEventHandler(bindingList_AddingNew);
			dataSourceType = typeof(X);
		}

		private void bindingList_AddingNew(object sender, AddingNewEventArgs e)
		{
			if (this.bindingList == null)
			{
				return;
			}
			// With no MC the new item is left to the list's default creation and is not given MC.
			if (this.mc == null)
			{
				return;
			}
			if (dataSourceType == null)
			{
				return;
			}

			// there is a special case where AddNew is being called manually when a drop occurs.
			// if there are empty rows when the user attempts to drag an drop, we do not want to add a new row.
			if (RowCount == bindingList.Count)
			{
				bindingList.RemoveAt(bindingList.Count -1);
			}

			object instance = Activator.CreateInstance(dataSourceType);
			PlugInDataSource ds = instance as PlugInDataSource;

			if (ds != null)
			{
				// Each new item gets this grid's MC.
				ds.MC = MC;
			}
			e.NewObject = instance;
		}
	}
}
