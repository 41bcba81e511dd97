/*
 * Lets the user choose an ordered list of group-by columns from the workspace's grid table and a
 * minimum observation count. It then rebuilds the workspace's Categories from that list and asks
 * the workspace's findings engine to generate findings. The left list is bound to every column
 * name, and the right list holds the chosen names as plain items. Add and Remove move names
 * between the two lists, and the text box selects a left-list entry whose name matches the typed
 * text exactly. The selection handlers set _enableOK and _enableRemove, and EnableDisableControls
 * reads those flags to switch the buttons on or off.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Krypton.Toolkit;
using EvroRix.Properties;

namespace EvroRix
{
    public class SaveFindingsForm : KryptonForm
    {
        /// <summary>
        /// Column names from the grid table; bound as the left list's DataSource and also passed on
        /// as the text box's autocomplete list.
        /// </summary>
        private List<string> _allColumns = new List<string>();
        /// <summary>
        /// Set when the selected left-list column is not yet in the group-by list; despite its name
        /// it enables the Add button, not OK.
        /// </summary>
        private bool _enableOK;
        /// <summary>
        /// Set while a group-by item is selected; it enables the Remove button.
        /// </summary>
        private bool _enableRemove;

        private System.ComponentModel.IContainer components;
        private KryptonButton kryptonButtonCancel;
        private KryptonButton kryptonButtonOK;
        private KryptonButton kryptonButtonAdd;
        private KryptonButton kryptonButtonRemove;
        private KryptonListBox kryptonListBoxColumns;
        private KryptonListBox kryptonListBoxGroupByColumns;
        private KryptonLabel kryptonLabelColumns;
        private KryptonLabel kryptonLabelGroupBy;
        private KryptonLabel kryptonLabelFindingObservationMin;
        private KryptonNumericUpDown kryptonNumericUpDownFindingObsMin;
        private KryptonTextBox kryptonTextBoxColumn;

        public SaveFindingsForm()
        {
            Icon = Properties.Resources.MainIcon;
            // SetDefaultValues must come after InitializeComponent because it works on the
            // controls and replaces the designer's 1 to 100 range of the numeric box.
            InitializeComponent();
            SetDefaultValues();
        }

        /// <summary>
        /// Because it has the same signature as Form.ShowDialog(), calls made through a
        /// SaveFindingsForm reference reach this version, which shows the form with no owner and
        /// only when the application owner is EvroRix.
        /// </summary>
        public void ShowDialog()
        {
            if (ApplicationSpace.Owner == GlobalDefinitions.ApplicationOwner.EvroRix)
            {
                ShowDialog(null);
            }
        }

        public void SetDefaultValues()
        {
            kryptonNumericUpDownFindingObsMin.Value = 1;
            kryptonNumericUpDownFindingObsMin.Minimum = 1;
            kryptonNumericUpDownFindingObsMin.Maximum = 1;

            kryptonTextBoxColumn.Text = string.Empty;
            // DataSource is cleared before Items.Clear because a WinForms list box does not allow
            // direct item changes while it is data-bound.
            kryptonListBoxColumns.DataSource = null;
            kryptonListBoxColumns.Items.Clear();
            kryptonListBoxGroupByColumns.DataSource = null;
            kryptonListBoxGroupByColumns.Items.Clear();

            _enableOK = false;
            _enableRemove = false;

            EnableDisableControls();

            // Without a grid table the lists stay empty, and the EnableDisableControls call above
            // has already disabled the action controls.
            if (ApplicationSpace.Workspace == null || ApplicationSpace.Workspace.DataGridDataTable == null)
                return;

            _allColumns = GlobalDefinitions.GetColumnListBasedOnViewOption(ApplicationSpace.Workspace.DataGridDataTable, GlobalDefinitions.DataGridViewOption.All);
            kryptonListBoxColumns.DataSource = _allColumns;

            // The minimum observation count can go up to the table's row count; for example, 250
            // rows allow values from 1 to 250.
            kryptonNumericUpDownFindingObsMin.Maximum = ApplicationSpace.Workspace.DataGridDataTable.Rows.Count;

            GlobalDefinitions.UpdateAutoCompleteSource(kryptonTextBoxColumn.AutoCompleteCustomSource, _allColumns);

            // Clearing both selections leaves Add and Remove off until the user picks an item.
            kryptonListBoxColumns.SelectedIndex = -1;
            kryptonListBoxGroupByColumns.SelectedIndex = -1;
        }

        public void kryptonButtonOK_Click(object sender, EventArgs e)
        {
            Cursor.Current = Cursors.WaitCursor;

            // Earlier categories are dropped, so every OK rebuilds the list from the group-by list
            // alone.
            ApplicationSpace.Workspace.Categories.Clear();

            // Order starts at 1 and follows the group-by list. For items Region then Year, Region
            // gets 1 and Year gets 2, and each Type is the DataType of the table column with that
            // name.
            var order = 1;
            foreach (var item in kryptonListBoxGroupByColumns.Items)
            {
                var category = new Category();
                category.Column = item.ToString();
                category.Order = order;
                category.Type = ApplicationSpace.Workspace.DataGridDataTable.Columns[item.ToString()].DataType;

                ApplicationSpace.Workspace.Categories.Add(category);
                ++order;
            }

            // The numeric box's decimal Value is cast to int before it is passed as the minimum
            // observation count.
            ApplicationSpace.Workspace.CreateFindingsEngine.GenerateFindings(ApplicationSpace.Workspace.DataGridDataTable, ApplicationSpace.Workspace.TreeViewFilterConditions, null, ApplicationSpace.Workspace.Categories, (int)kryptonNumericUpDownFindingObsMin.Value);
            Close();

            Cursor.Current = Cursors.Default;
        }

        public void kryptonButtonCancel_Click(object sender, EventArgs e)
        {
            Close();
        }

        /// <summary>
        /// When there is no table or it has no rows, every action control is disabled. Otherwise OK
        /// needs at least one group-by column, Add follows _enableOK and Remove follows
        /// _enableRemove.
        /// </summary>
        private void EnableDisableControls()
        {
            if (ApplicationSpace.Workspace == null || ApplicationSpace.Workspace.DataGridDataTable == null ||
                ApplicationSpace.Workspace.DataGridDataTable.Rows.Count == 0)
            {
                kryptonButtonOK.Enabled = false;
                kryptonButtonAdd.Enabled = false;
                kryptonButtonRemove.Enabled = false;
                kryptonNumericUpDownFindingObsMin.Enabled = false;
            }
            else
            {
                if (kryptonListBoxGroupByColumns.Items.Count > 0)
                    kryptonButtonOK.Enabled = true;
                else
                    kryptonButtonOK.Enabled = false;

                kryptonButtonAdd.Enabled = _enableOK;
                kryptonButtonRemove.Enabled = _enableRemove;

                kryptonNumericUpDownFindingObsMin.Enabled = true;
            }
        }

        private void kryptonButtonAdd_Click(object sender, EventArgs e)
        {
            // Nothing happens when no left-list column is selected.
            if (kryptonListBoxColumns.SelectedIndex < 0)
                return;

            var newItem = kryptonListBoxColumns.Items[kryptonListBoxColumns.SelectedIndex].ToString();
            // The group-by list is not data-bound, so its Items collection can take the name
            // directly.
            kryptonListBoxGroupByColumns.Items.Add(newItem);

            // Clearing the selection raises SelectedIndexChanged, and that handler refreshes the
            // buttons, so OK turns on once the first column has been added.
            kryptonListBoxColumns.SelectedIndex = -1;

            // An empty text matches no list item, so the text box handler keeps the left selection
            // cleared.
            kryptonTextBoxColumn.Text = string.Empty;
        }

        private void kryptonButtonRemove_Click(object sender, EventArgs e)
        {
            if (kryptonListBoxGroupByColumns.SelectedIndex < 0)
                return;

            // EnableDisableControls then turns OK off again if this was the last group-by column.
            kryptonListBoxGroupByColumns.Items.RemoveAt(kryptonListBoxGroupByColumns.SelectedIndex);

            EnableDisableControls();
        }

        private void kryptonListBoxColumns_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Clearing this selection runs the group-by handler, which turns _enableRemove off, so
            // picking a source column disables Remove.
            kryptonListBoxGroupByColumns.ClearSelected();

            if (kryptonListBoxColumns.SelectedIndex >= 0)
            {
                kryptonTextBoxColumn.Text = kryptonListBoxColumns.Items[kryptonListBoxColumns.SelectedIndex].ToString();

                // This check keeps a column from being added twice; selecting Region after it has
                // already been added leaves Add disabled.
                if (!kryptonListBoxGroupByColumns.Items.Contains(kryptonTextBoxColumn.Text))
                    _enableOK = true;
                else
                    _enableOK = false;
            }
            else
            {
                kryptonTextBoxColumn.Text = string.Empty;
            }

            EnableDisableControls();
        }

        private void kryptonListBoxGroupByColumns_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (kryptonListBoxGroupByColumns.SelectedIndex >= 0)
            {
                _enableRemove = true;
            }
            else
            {
                _enableRemove = false;
            }

            EnableDisableControls();
        }

        private void kryptonTextBoxColumn_TextChanged(object sender, EventArgs e)
        {
            string columnName = kryptonTextBoxColumn.Text;

            // IndexOf compares with string equality, so only an exact, case-sensitive column name
            // selects an entry; any other text clears the selection.
            int id = kryptonListBoxColumns.Items.IndexOf(columnName);
            if (id < 0)
            {
                kryptonListBoxColumns.SelectedIndex = -1;
                return;
            }

            // The index is assigned only when it differs. Otherwise the left-list handler, which
            // writes the same name back into this box, would raise TextChanged again and loop.
            if (id != kryptonListBoxColumns.SelectedIndex)
                kryptonListBoxColumns.SelectedIndex = id;
        }

        /// <summary>
        /// Disposes the designer component container, if one exists, before the base form cleanup.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Creates the eleven controls, lays them out, and hooks up the four button clicks, the two
        /// list selection handlers and the text box's TextChanged. The numeric box's 1 to 100 range
        /// set here is later replaced by SetDefaultValues.
        /// </summary>
        private void InitializeComponent()
        {
            kryptonButtonCancel = new KryptonButton();
            kryptonButtonOK = new KryptonButton();
            kryptonButtonAdd = new KryptonButton();
            kryptonButtonRemove = new KryptonButton();
            kryptonListBoxColumns = new KryptonListBox();
            kryptonListBoxGroupByColumns = new KryptonListBox();
            kryptonLabelColumns = new KryptonLabel();
            kryptonLabelGroupBy = new KryptonLabel();
            kryptonLabelFindingObservationMin = new KryptonLabel();
            kryptonNumericUpDownFindingObsMin = new KryptonNumericUpDown();
            kryptonTextBoxColumn = new KryptonTextBox();
            SuspendLayout();
            //
            // kryptonButtonCancel
            //
            kryptonButtonCancel.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            kryptonButtonCancel.Location = new System.Drawing.Point(630, 353);
            kryptonButtonCancel.Name = "kryptonButtonCancel";
            kryptonButtonCancel.Size = new System.Drawing.Size(70, 25);
            kryptonButtonCancel.TabIndex = 16;
            kryptonButtonCancel.Values.Text = "Cancel";
            kryptonButtonCancel.Click += new EventHandler(kryptonButtonCancel_Click);
            //
            // kryptonButtonOK
            //
            kryptonButtonOK.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            kryptonButtonOK.Location = new System.Drawing.Point(547, 353);
            kryptonButtonOK.Name = "kryptonButtonOK";
            kryptonButtonOK.Size = new System.Drawing.Size(70, 25);
            kryptonButtonOK.TabIndex = 15;
            kryptonButtonOK.Values.Text = "OK";
            kryptonButtonOK.Click += new EventHandler(kryptonButtonOK_Click);
            //
            // kryptonButtonAdd
            //
            kryptonButtonAdd.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            kryptonButtonAdd.Location = new System.Drawing.Point(318, 63);
            kryptonButtonAdd.Name = "kryptonButtonAdd";
            kryptonButtonAdd.Size = new System.Drawing.Size(75, 25);
            kryptonButtonAdd.TabIndex = 23;
            kryptonButtonAdd.Values.Text = "Add";
            kryptonButtonAdd.Click += new EventHandler(kryptonButtonAdd_Click);
            //
            // kryptonButtonRemove
            //
            kryptonButtonRemove.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            kryptonButtonRemove.Location = new System.Drawing.Point(318, 103);
            kryptonButtonRemove.Name = "kryptonButtonRemove";
            kryptonButtonRemove.Size = new System.Drawing.Size(75, 25);
            kryptonButtonRemove.TabIndex = 24;
            kryptonButtonRemove.Values.Text = "Remove";
            kryptonButtonRemove.Click += new EventHandler(kryptonButtonRemove_Click);
            //
            // kryptonListBoxColumns
            //
            kryptonListBoxColumns.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            kryptonListBoxColumns.Location = new System.Drawing.Point(12, 63);
            kryptonListBoxColumns.Name = "kryptonListBoxColumns";
            kryptonListBoxColumns.Size = new System.Drawing.Size(290, 277);
            kryptonListBoxColumns.TabIndex = 25;
            kryptonListBoxColumns.SelectedIndexChanged += new EventHandler(kryptonListBoxColumns_SelectedIndexChanged);
            //
            // kryptonListBoxGroupByColumns
            //
            kryptonListBoxGroupByColumns.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Right;
            kryptonListBoxGroupByColumns.Location = new System.Drawing.Point(410, 38);
            kryptonListBoxGroupByColumns.Name = "kryptonListBoxGroupByColumns";
            kryptonListBoxGroupByColumns.Size = new System.Drawing.Size(290, 302);
            kryptonListBoxGroupByColumns.TabIndex = 26;
            kryptonListBoxGroupByColumns.SelectedIndexChanged += new EventHandler(kryptonListBoxGroupByColumns_SelectedIndexChanged);
            //
            // kryptonLabelColumns
            //
            kryptonLabelColumns.Location = new System.Drawing.Point(12, 12);
            kryptonLabelColumns.Name = "kryptonLabelColumns";
            kryptonLabelColumns.Size = new System.Drawing.Size(61, 20);
            kryptonLabelColumns.TabIndex = 27;
            kryptonLabelColumns.Values.Text = "Columns:";
            //
            // kryptonLabelGroupBy
            //
            kryptonLabelGroupBy.Anchor = AnchorStyles.Top | AnchorStyles.Right;
            kryptonLabelGroupBy.Location = new System.Drawing.Point(410, 12);
            kryptonLabelGroupBy.Name = "kryptonLabelGroupBy";
            kryptonLabelGroupBy.Size = new System.Drawing.Size(64, 20);
            kryptonLabelGroupBy.TabIndex = 28;
            kryptonLabelGroupBy.Values.Text = "Group By:";
            //
            // kryptonLabelFindingObservationMin
            //
            kryptonLabelFindingObservationMin.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            kryptonLabelFindingObservationMin.Location = new System.Drawing.Point(12, 353);
            kryptonLabelFindingObservationMin.Name = "kryptonLabelFindingObservationMin";
            kryptonLabelFindingObservationMin.Size = new System.Drawing.Size(148, 20);
            kryptonLabelFindingObservationMin.TabIndex = 30;
            kryptonLabelFindingObservationMin.Values.Text = "Finding Observation Min:";
            //
            // kryptonNumericUpDownFindingObsMin
            //
            kryptonNumericUpDownFindingObsMin.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            kryptonNumericUpDownFindingObsMin.Increment = 1;
            kryptonNumericUpDownFindingObsMin.Location = new System.Drawing.Point(166, 351);
            kryptonNumericUpDownFindingObsMin.Maximum = 100;
            kryptonNumericUpDownFindingObsMin.Minimum = 1;
            kryptonNumericUpDownFindingObsMin.Name = "kryptonNumericUpDownFindingObsMin";
            kryptonNumericUpDownFindingObsMin.Size = new System.Drawing.Size(58, 22);
            kryptonNumericUpDownFindingObsMin.TabIndex = 31;
            kryptonNumericUpDownFindingObsMin.Value = 1;
            //
            // kryptonTextBoxColumn
            //
            kryptonTextBoxColumn.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            kryptonTextBoxColumn.AutoCompleteMode = AutoCompleteMode.Suggest;
            kryptonTextBoxColumn.AutoCompleteSource = AutoCompleteSource.CustomSource;
            kryptonTextBoxColumn.Location = new System.Drawing.Point(12, 38);
            kryptonTextBoxColumn.Name = "kryptonTextBoxColumn";
            kryptonTextBoxColumn.Size = new System.Drawing.Size(290, 23);
            kryptonTextBoxColumn.TabIndex = 32;
            kryptonTextBoxColumn.TextChanged += new EventHandler(kryptonTextBoxColumn_TextChanged);
            //
            // SaveFindingsForm
            //
            AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            AutoScaleMode = AutoScaleMode.Font;
            ClientSize = new System.Drawing.Size(712, 389);
            Controls.Add(kryptonTextBoxColumn);
            Controls.Add(kryptonNumericUpDownFindingObsMin);
            Controls.Add(kryptonLabelFindingObservationMin);
            Controls.Add(kryptonLabelGroupBy);
            Controls.Add(kryptonLabelColumns);
            Controls.Add(kryptonListBoxGroupByColumns);
            Controls.Add(kryptonListBoxColumns);
            Controls.Add(kryptonButtonRemove);
            Controls.Add(kryptonButtonAdd);
            Controls.Add(kryptonButtonCancel);
            Controls.Add(kryptonButtonOK);
            FormBorderStyle = FormBorderStyle.FixedSingle;
            Name = "SaveFindingsForm";
            Text = "Create Findings";
            ResumeLayout(false);
            PerformLayout();
        }
    }
}
