using System;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;
using Krypton.Toolkit;

namespace EvroRix
{
    /// <summary>
    /// The Findings page: the project's findings, and the contents of the one selected. A content
    /// can be opened in the finders (to be replaced there), edited or deleted.
    /// </summary>
    public class OpenFindingsUserControl : EvroRixBaseControl
    {
        private KryptonDataGridView findingsDataGridView = new KryptonDataGridView();
        private KryptonDataGridView findingContentsDataGridView = new KryptonDataGridView();

        /// <summary>True while a content opened from this page waits to be replaced by the finders.</summary>
        public bool ReplaceFinding { get; set; }

        public OpenFindingsUserControl()
        {
            PageTitle = "Findings";
            foreach (KryptonDataGridView grid in new[] { findingsDataGridView, findingContentsDataGridView })
            {
                grid.Dock = DockStyle.Fill;
                grid.ReadOnly = true;
                grid.AllowUserToAddRows = false;
                grid.SelectionMode = DataGridViewSelectionMode.FullRowSelect;
                grid.MultiSelect = false;
                grid.DataBindingComplete += (s, e) => ((DataGridView)s).Columns["Id"].Visible = false;
            }
            findingsDataGridView.Name = "findingsDataGridView";
            findingContentsDataGridView.Name = "findingContentsDataGridView";
            var split = new SplitContainer { Dock = DockStyle.Fill, Orientation = Orientation.Horizontal };
            split.Panel1.Controls.Add(findingsDataGridView);
            split.Panel2.Controls.Add(findingContentsDataGridView);
            Controls.Add(split);

            var menu = new ContextMenuStrip();
            menu.Items.Add("Open", null, (s, e) => OpenSelectedFindingContent());
            menu.Items.Add("Delete", null, (s, e) => DeleteSelectedFindingContent());
            findingContentsDataGridView.ContextMenuStrip = menu;
            findingsDataGridView.ContextMenuStrip = new ContextMenuStrip();
            findingsDataGridView.ContextMenuStrip.Items.Add("Edit", null, (s, e) => EditSelectedFinding());
            findingsDataGridView.ContextMenuStrip.Items.Add("Delete", null, (s, e) => DeleteSelectedFinding());
            findingsDataGridView.SelectionChanged += (s, e) => FillFindingContents();

            Workspace workspace = ApplicationSpace.Workspace;
            workspace.OnFindingAdded += (s, e) => FillFindings();
            workspace.OnFindingDeleted += (s, e) => FillFindings();
            workspace.OnFindingContentDeleted += (s, e) => FillFindings();
            workspace.OnFindingEdited += (s, e) => FillFindings();
            workspace.OnFindingUpdated += (s, e) => FillFindings();
            workspace.OnProjectChanged += (s, e) => { ReplaceFinding = false; FillFindings(); };
        }

        public KryptonDataGridView GetFindingsDataGridView()
        {
            return findingsDataGridView;
        }

        public KryptonDataGridView GetFindingContentsDataGridView()
        {
            return findingContentsDataGridView;
        }

        public void FillFindings()
        {
            var table = new DataTable();
            table.Columns.Add("Id", typeof(Guid));
            table.Columns.Add("Name");
            table.Columns.Add("Type");
            table.Columns.Add("Observations", typeof(long));
            table.Columns.Add("Description");
            foreach (Finding finding in ApplicationSpace.Workspace.ProjectFindings)
            {
                table.Rows.Add(finding.Id, finding.Name, finding.Type.ToString(), finding.Observations, finding.Description);
            }
            findingsDataGridView.DataSource = table;
            FillFindingContents();
        }

        private Finding SelectedFinding()
        {
            if (findingsDataGridView.CurrentRow == null)
            {
                return null;
            }
            return ApplicationSpace.Workspace.GetFinding((Guid)findingsDataGridView.CurrentRow.Cells["Id"].Value);
        }

        private FindingContent SelectedFindingContent()
        {
            if (findingContentsDataGridView.CurrentRow == null)
            {
                return null;
            }
            return ApplicationSpace.Workspace.GetFindingContent((Guid)findingContentsDataGridView.CurrentRow.Cells["Id"].Value);
        }

        private void FillFindingContents()
        {
            var table = new DataTable();
            table.Columns.Add("Id", typeof(Guid));
            table.Columns.Add("Name");
            table.Columns.Add("Column");
            table.Columns.Add("Kind");
            table.Columns.Add("Value", typeof(double));
            table.Columns.Add("Method");
            Finding finding = SelectedFinding();
            if (finding != null)
            {
                foreach (FindingContent content in finding.FindingContents.Values)
                {
                    table.Rows.Add(content.Id, content.Name, content.ColumnName, content.Kind.ToString(), (object)content.Value ?? DBNull.Value, content.Method);
                }
            }
            findingContentsDataGridView.DataSource = table;
        }

        /// <summary>Loads the content's finding into the finders; a finding made from them then replaces it.</summary>
        public void OpenSelectedFindingContent()
        {
            FindingContent content = SelectedFindingContent();
            if (content == null)
            {
                return;
            }
            ReplaceFinding = true;
            ApplicationSpace.Workspace.FindingContent = content;
            ApplicationSpace.Workspace.PushFindingToControls();
        }

        public void EditSelectedFinding()
        {
            Finding finding = SelectedFinding();
            if (finding == null)
            {
                return;
            }
            var editFindingForm = new EditFindingForm();
            editFindingForm.Finding = finding;
            editFindingForm.OnEditFindingFormButtonClicked += (s, e) => ApplicationSpace.Workspace.EditFinding(finding, SelectedFindingContent());
            editFindingForm.ShowDialog();
        }

        public void DeleteSelectedFindingContent()
        {
            FindingContent content = SelectedFindingContent();
            if (content != null)
            {
                ApplicationSpace.Workspace.DeleteFindingContent(content);
            }
        }

        public void DeleteSelectedFinding()
        {
            Finding finding = SelectedFinding();
            if (finding != null)
            {
                ApplicationSpace.Workspace.DeleteFinding(finding);
            }
        }
    }
}
