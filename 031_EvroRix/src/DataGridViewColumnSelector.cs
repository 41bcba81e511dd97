/*
 * Attaches to a DataGridView and, when the grid's top-left header cell is right-clicked, shows a
 * drop-down holding a checked list of column headers. Each entry starts checked when its column is
 * visible. The constructor builds the list and its ToolStripDropDown host once. The DataGridView
 * setter moves the click handler from the old grid to the new one. Each qualifying click rebuilds
 * the entries from the grid's current columns, filtered by the ribbon's grid view option.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace EvroRix
{
    internal class DataGridViewColumnSelector
    {
        DataGridView mDataGridView;
        CheckedListBox mCheckedListBox;
        ToolStripDropDown mPopup;

        public DataGridView DataGridView
        {
            get { return mDataGridView; }
            set
            {
                // Unhooking the previous grid first stops a replaced grid from still opening this
                // popup.
                if (mDataGridView != null)
                {
                    mDataGridView.CellMouseClick -= mDataGridView_CellMouseClick;
                }
                mDataGridView = value;

                if (mDataGridView != null)
                {
                    mDataGridView.CellMouseClick += mDataGridView_CellMouseClick;
                }
            }
        }

        private void mDataGridView_CellMouseClick(object sender, DataGridViewCellMouseEventArgs e)
        {
            if (e.Button == MouseButtons.Right)
            {
                // Row and column index -1 together mean the corner header cell, so clicks on cells
                // or ordinary headers do nothing.
                if (e.RowIndex == -1 && e.ColumnIndex == -1)
                {
                    mCheckedListBox.Items.Clear();
                    foreach (DataGridViewColumn column in mDataGridView.Columns)
                    {
                        // The Id column is never offered. TextOnly lists only text-typed columns,
                        // NonText lists non-text columns plus Name, and any other option lists all
                        // columns.
                        if (column.Name != "Id")
                        {
                            if (ApplicationSpace.Workspace.RibbonBarHomeTabOptions.DataGridViewOption == GlobalDefinitions.DataGridViewOption.TextOnly)
                            {
                                if (GlobalDefinitions.IsTextType(column.ValueType))
                                    mCheckedListBox.Items.Add(column.HeaderText, column.Visible);
                            }
                            else if (ApplicationSpace.Workspace.RibbonBarHomeTabOptions.DataGridViewOption == GlobalDefinitions.DataGridViewOption.NonText)
                            {
                                if (!GlobalDefinitions.IsTextType(column.ValueType) || column.Name == "Name")
                                    mCheckedListBox.Items.Add(column.HeaderText, column.Visible);
                            }
                            else
                            {
                                mCheckedListBox.Items.Add(column.HeaderText, column.Visible);
                            }
                        }
                    }
                    //Calculate the dropdown height
                    var height = (mCheckedListBox.Items.Count * 16) + 7;
                    // The height grows with the item count and is capped at MaxHeight. For
                    // example, 5 items give 5*16+7 = 87 pixels, while 20 items give 327, so 300 is
                    // used.
                    mCheckedListBox.Height = height < MaxHeight ? height : MaxHeight;

                    mCheckedListBox.Width = Width;

                    //Show the menu at the click position
                    mPopup.Show(mDataGridView.PointToScreen(new Point(e.X, e.Y)));
                }
            }
        }

        public int MaxHeight = 300; // pixels
        public int Width = 200; // pixels

        public DataGridViewColumnSelector()
        {
            mCheckedListBox = new CheckedListBox();
            mCheckedListBox.CheckOnClick = true;
            mCheckedListBox.ItemCheck += mCheckedListBox_ItemCheck;

            // Wrapping the list in a ToolStripControlHost with no padding or margin lets a plain
            // control sit inside the drop-down that is shown at the click point.
            var hostItem = new ToolStripControlHost(mCheckedListBox);
            hostItem.Padding = Padding.Empty;
            hostItem.Margin = Padding.Empty;
            hostItem.AutoSize = false;

            mPopup = new ToolStripDropDown();
            mPopup.Padding = Padding.Empty;
            mPopup.Items.Add(hostItem);
        }

        /// <summary>
        /// Builds the popup first, then assigns through the DataGridView setter so the click
        /// handler is attached to the given grid.
        /// </summary>
        public DataGridViewColumnSelector(DataGridView dgv)
           : this()
        {
            DataGridView = dgv;
        }

        void mCheckedListBox_ItemCheck(object sender, ItemCheckEventArgs e)
        {
        }
    }
}
