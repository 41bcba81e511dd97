/*
 * Finds templates and shows them as a browsable list, with a category grid beside it. The first
 * search, and any search after the connection comes back, runs GetAllTemplatesAndFillCategories on
 * the background worker. That call merges online and local templates into _allTemplates and builds
 * the category table. Other searches skip the reload and filter the cached _allTemplates. Either
 * way, ShowSearchingResults binds the table, FilterTemplates fills _filteredTemplates, and
 * UpdateFlowLayoutPanel builds one summary control per match. Changing the Selection property is
 * what starts each search. The next/previous methods walk _filteredTemplates in the same order the
 * panel shows them.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using static TPDotNetDll.Utility;
using TPDotNetDll.Templates;
using GalvaNo.Properties;

namespace GalvaNo
{
    public partial class SearchControl: UserControl, ITemplateContainer
    {
        /// <summary>
        /// Owner passed to the constructor; the Home button calls its SwitchControls with null.
        /// </summary>
        NewMasterControl _newMasterControl;
        /// <summary>
        /// Current category and keywords. The constructor creates it, and the setter, the not-found
        /// message and the grid handlers all dereference it, so it must not be null.
        /// </summary>
        Selection _selection;
        /// <summary>
        /// Created once in the constructor and reused for every reload. While it is busy, the
        /// search button aborts it instead of starting another search.
        /// </summary>
        AbortableBackgroundWorker _backgroundWorker;

        // template collections
        List<Template> _allTemplates;
        /// <summary>
        /// Null until the first FilterTemplates call; ShowSearchingResults treats null the same as
        /// an empty result.
        /// </summary>
        List<Template> _filteredTemplates;
        /// <summary>
        /// Written only by the worker's DoWork and bound to the grid in ShowSearchingResults, so it
        /// is null until the first load finishes.
        /// </summary>
        DataTable _categoryDataTable;

        /// <summary>
        /// Last connectivity result. It starts false and is reset to false when loading online
        /// templates throws, so the next search checks the connection again and may reload. It also
        /// decides whether labelNoInternet is shown.
        /// </summary>
        bool _lastInternetConnectionCheck;

        public NewMasterControl NewMasterControl { get { return _newMasterControl; } }

        public MyDataGridView GetCategoryDataGridView()
        {
            return dataGridViewCategory;
        }

        /// <summary>
        /// Assigning this property always runs a search, even when the same object is assigned
        /// again after its fields change, as ButtonSearchClicked and the grid click handler do.
        /// </summary>
        public Selection Selection 
        { 
            get 
            { 
                return _selection; 
            } 
            set 
            { 
                _selection = value;
                // The text box is updated before the search so it always shows the keywords being
                // searched.
                textBoxSearch.Text = _selection.Keywords;
                SearchingTemplates();
            } 
        }

        public AbortableBackgroundWorker BackgroundWorker { get { return _backgroundWorker; } }


        public SearchControl(NewMasterControl newMasterControl)
        {
            InitializeComponent();

            // Starting as offline makes the first online-enabled search run a connection check.
            _lastInternetConnectionCheck = false;
            // initialize UI
            labelNoInternet.Text = Globals.GetDisplayName(26425, "No Internet connection. Local templates search only.");
            labelNoInternet.Visible = false;

            _newMasterControl = newMasterControl;

            // An empty list makes the first SearchingTemplates call load templates instead of
            // filtering.
            _allTemplates = new List<Template>();

            Globals.FixTextboxBorderStyleIssue(this.textBoxSearch);

            // The designer gives this panel a fixed size; filling its parent lets it follow the
            // control's size at run time.
            flowLayoutPanelTemplates.Dock = DockStyle.Fill;

            _backgroundWorker = new AbortableBackgroundWorker();
            _backgroundWorker.DoWork += new DoWorkEventHandler(_backgroundWorker_DoWork);
            _backgroundWorker.RunWorkerCompleted += new RunWorkerCompletedEventHandler(_backgroundWorker_RunWorkerCompleted);

            this.buttonHome.Font = new Font(SystemFonts.MenuFont.FontFamily, 10, FontStyle.Regular);
            this.buttonHome.Text = Globals.GetDisplayName(26434, "Home");

            this.labelCategory.Font = new Font(SystemFonts.MenuFont.FontFamily, 12, FontStyle.Regular);
            this.labelCategory.Text = Globals.GetDisplayName(26435, "Category");

            // The default selection uses the same all-categories name that FilterTemplates and
            // GetAllTemplatesAndFillCategories compare against, so that name must not change in
            // only one place.
            _selection = new Selection(Globals.GetDisplayName(26454, "All Categories"), "");

            // make the image the size of the button
            TPDotNetDll.Utility.Image.AdjustButtonImageSize(buttonHome);
        }

        /// <summary>
        /// Runs on the worker thread. Besides returning the category table, the call replaces
        /// _allTemplates and may update _lastInternetConnectionCheck.
        /// </summary>
        void _backgroundWorker_DoWork(object sender, DoWorkEventArgs e)
        {
            _categoryDataTable = GetAllTemplatesAndFillCategories();
        }

        /// <summary>
        /// Runs after a load ends, whether it finished, was cancelled or threw.
        /// </summary>
        void _backgroundWorker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            // The control may have been disposed while the load was running, and then its child
            // controls must not be touched.
            if (this.IsDisposed)
                return; 

            if (e.Cancelled)
            {
                
                this.ShowCancelMessage();
            }
            else if (e.Error != null)
            {
                // An exception thrown in DoWork arrives here as e.Error; it is only reported, and
                // the previous results stay in place.
                MessageBox.Show(e.Error.Message); 
            }
            else
            {
                ShowSearchingResults();
            }
            // Puts back the search icon that SearchingTemplates swapped for a stop icon when the
            // load started.
            buttonSearch.SetButtonImage(Properties.Resources.search.ToBitmap(), new Size(16, 16));
            // The no-internet label is only changed when online search is enabled; otherwise it
            // keeps its current visibility.
            if (Globals.SearchOnlineTemplates)
            {
                if (_lastInternetConnectionCheck == false)
                {
                    labelNoInternet.Visible = true;
                }
                else
                {
                    labelNoInternet.Visible = false;
                }
            }
        }

        private void buttonSearch_Click(object sender, EventArgs e)
        {
            ButtonSearchClicked(textBoxSearch.Text);
        }

        private void textBoxSearch_KeyDown(object sender, KeyEventArgs e)
        {
            // Enter starts the same search as the button.
            if (e.KeyCode == Keys.Enter || e.KeyCode == Keys.Return)
            {
                ButtonSearchClicked(textBoxSearch.Text);
            }
        }

        /// <summary>
        /// The same button starts and stops a search. While a load runs, a click only aborts it,
        /// and the typed keywords are applied on the next click.
        /// </summary>
        private void ButtonSearchClicked(string keywords)
        {
            if (_backgroundWorker.IsBusy == true)
            {
                _backgroundWorker.Abort();
                return;
            }

            _selection.Keywords = keywords;
            // Assigning the property again is what starts the search.
            this.Selection = _selection;
        }

        private void buttonHome_MouseEnter(object sender, EventArgs e)
        {
            this.buttonHome.BackColor = Color.LightBlue;
        }

        private void buttonHome_MouseLeave(object sender, EventArgs e)
        {
            this.buttonHome.BackColor = Color.Transparent;
        }

        private void buttonHome_Click(object sender, EventArgs e)
        {
            _newMasterControl.SwitchControls(null);
        }

        /// <summary>
        /// Decides between a reload and an in-memory filter. Reload when _allTemplates is empty,
        /// which is always true on the first call and stays true while loads return nothing. Also
        /// reload when online search is on, the last check failed, and a new check now succeeds.
        /// Example: the control starts offline, the user connects, then searches; the check returns
        /// true, so online templates are fetched.
        /// </summary>
        private void SearchingTemplates()
        {
            if (_selection == null)
                return; 

            bool searchOnline = false;  
            if (_allTemplates.Count == 0)
            {
                searchOnline = true; 
            }
            else if (Globals.SearchOnlineTemplates && _lastInternetConnectionCheck == false)
            {
                // Search templates online GalvaNo has been loaded but without Internet connection
                _lastInternetConnectionCheck = Globals.DetectInternetConnection();
                if (_lastInternetConnectionCheck == true)
                {
                    searchOnline = true;
                }
            }
            
            if (searchOnline == true)
            {
                // refresh template collections
                buttonSearch.SetButtonImage(Resources.stopSearch.ToBitmap(), new Size(16, 16));
                // Calling RunWorkerAsync on a busy BackgroundWorker throws
                // InvalidOperationException, so a running load is simply left to finish.
                if (_backgroundWorker.IsBusy == false)
                {
                    // Refresh inside ShowSearchingMessage paints the progress view before the
                    // worker starts.
                    this.ShowSearchingMessage();  
                    _backgroundWorker.RunWorkerAsync();
                }

            }
            else
            {
                ShowSearchingResults();
            }
        }

        private void ShowSearchingResults()
        {
            // Binding raises DataBindingComplete, which selects the row for the current category.
            dataGridViewCategory.DataSource = _categoryDataTable;
            // Filtering happens after the table is rebound, so the grid and the template list come
            // from the same _allTemplates.
            FilterTemplates(_selection);

            if(_filteredTemplates == null || _filteredTemplates.Count == 0)
            {
                ShowNotFoundMessage();
            }
            else
            {
                UpdateFlowLayoutPanelTemplate(); 
            }

        }

        /// <summary>
        /// Swaps the message view for the result view; both share the same panel.
        /// </summary>
        private void UpdateFlowLayoutPanelTemplate()
        {
            UpdateFlowLayoutPanel(_filteredTemplates);
            richTextBoxSearch.Visible = false;
            pictureBoxDownloading.Visible = false;

            labelCategory.Visible = true;
            dataGridViewCategory.Visible = true;
            flowLayoutPanelTemplates.Visible = true;

        }

        /// <summary>
        /// Hides the results, shows the progress text and animation, and repaints at once so the
        /// user sees them before the load starts.
        /// </summary>
        public void ShowSearchingMessage()
        {
            labelCategory.Visible = false;
            dataGridViewCategory.Visible = false;
            flowLayoutPanelTemplates.Visible = false;

            richTextBoxSearch.ResetText();
            richTextBoxSearch.SelectionFont = new Font(SystemFonts.MenuFont.FontFamily, 10, FontStyle.Bold);
            richTextBoxSearch.AppendText(Globals.GetDisplayName(26429, "SEARCHING PRICE ONLINE TEMPLATES..."));
            richTextBoxSearch.Visible = true;

            pictureBoxDownloading.Image = Properties.Resources.downloading;
            pictureBoxDownloading.SizeMode = PictureBoxSizeMode.StretchImage;
            pictureBoxDownloading.Visible = true;
            panelFlowLayoutPanel.Refresh();
        }

        /// <summary>
        /// When the selection's Category is empty, the message quotes only the keywords; otherwise
        /// it also names the category. The category grid stays visible so the user can pick another
        /// one.
        /// </summary>
        public void ShowNotFoundMessage()
        {
            labelCategory.Visible = true;
            dataGridViewCategory.Visible = true;
            flowLayoutPanelTemplates.Visible = false;
            pictureBoxDownloading.Visible = false;

            richTextBoxSearch.ResetText();

            string notFoundText = Globals.GetDisplayName(26430, "We couldn't find any PRICE templates that matched"); 
            if (_selection.Category.Length == 0)
            {
                notFoundText = notFoundText + " \"" + _selection.Keywords + "\""; 
            }
            else
            {
                notFoundText = notFoundText + " \"" + _selection.Keywords + "\" " + Globals.GetDisplayName(26455, "in category") + " \"" + _selection.Category + "\"";
            }

            // SelectionFont is set before each AppendText so the new font applies to the text
            // appended next: a bold heading, then regular hints.
            richTextBoxSearch.SelectionFont = new Font(SystemFonts.MenuFont.FontFamily, 10, FontStyle.Bold);
            richTextBoxSearch.AppendText(notFoundText);

            richTextBoxSearch.AppendText(System.Environment.NewLine);
            richTextBoxSearch.AppendText(System.Environment.NewLine);
            richTextBoxSearch.SelectionFont = new Font(SystemFonts.MenuFont.FontFamily, 10, FontStyle.Regular);
            richTextBoxSearch.AppendText(Globals.GetDisplayName(26431, "To broaden your search")); 
            richTextBoxSearch.AppendText(System.Environment.NewLine);
            richTextBoxSearch.AppendText(System.Environment.NewLine);
            // The indent applies to the two hint lines appended after it.
            richTextBoxSearch.SelectionIndent = 10;
            richTextBoxSearch.SelectionFont = new Font(SystemFonts.MenuFont.FontFamily, 10, FontStyle.Regular);
            richTextBoxSearch.AppendText("> " + Globals.GetDisplayName(26432, "Try another phrase"));
            richTextBoxSearch.AppendText(System.Environment.NewLine);
            richTextBoxSearch.SelectionFont = new Font(SystemFonts.MenuFont.FontFamily, 10, FontStyle.Regular);
            richTextBoxSearch.AppendText("> " + Globals.GetDisplayName(26433, "Check your spelling"));
            richTextBoxSearch.Visible = true;

            panelFlowLayoutPanel.Refresh();
        }

        /// <summary>
        /// Shown when a load ends as cancelled. The category grid is hidden as well, because the
        /// table may not have been rebuilt.
        /// </summary>
        public void ShowCancelMessage()
        {
            labelCategory.Visible = false;
            dataGridViewCategory.Visible = false;
            flowLayoutPanelTemplates.Visible = false;
            pictureBoxDownloading.Visible = false;

            richTextBoxSearch.ResetText();

            string cancelText = Globals.GetDisplayName(26467, "The search operation is canceled"); 

            richTextBoxSearch.SelectionFont = new Font(SystemFonts.MenuFont.FontFamily, 10, FontStyle.Bold);
            richTextBoxSearch.AppendText(cancelText);
            
            richTextBoxSearch.Visible = true;

            panelFlowLayoutPanel.Refresh();
        }

        /// <summary>
        /// Rebuilds the panel from scratch. It clears the old controls and updates pin information,
        /// then adds one summary control per template in the order GetOrderedTemplateList returns.
        /// Each control gets five handlers, one of which (pinning) calls this method again, so the
        /// order is refreshed after every pin change.
        /// </summary>
        private void UpdateFlowLayoutPanel(List<Template> filteredTemplateList)
        {
            flowLayoutPanelTemplates.Controls.Clear();

            Globals.UpdateTemplatesPinnedInformation(filteredTemplateList); 

            foreach (Template template in Globals.GetOrderedTemplateList(filteredTemplateList))
            {
                TemplateSummaryControl control = new TemplateSummaryControl(template, this);  
                control.templateDownloadedHandler += templateSummaryControl_templateDownloadedHandler;
                control.templateUseLocalHandler += templateSummaryControl_templateUseLocalHandler;
                control.templatePinnedHandler += templateSummaryControl_templatePinnedHandler;
                control.templateFlashHandler += templateSummaryControl_templateFlashHandler;
                control.controlClicked += templateSummaryControl_controlClicked;
                flowLayoutPanelTemplates.Controls.Add(control);
            }
            flowLayoutPanelTemplates.Update();

        }

        /// <summary>
        /// A click on one summary control recolors all of them in the panel.
        /// </summary>
        void templateSummaryControl_controlClicked(object sender, EventArgs e)
        {
            Globals.UpdateTemplateSummaryControlsBackgroundColor(flowLayoutPanelTemplates);
        }

        /// <summary>
        /// Loads every template, whatever the user has typed. The local selection below is a fresh
        /// default and never _selection, so the user's keywords and category are applied later by
        /// FilterTemplates.
        /// </summary>
        private DataTable GetAllTemplatesAndFillCategories()
        {
            DataTable theCategoryDataTable;
            Selection selection = new Selection(Globals.GetDisplayName(26454, "All Categories"), ""); 

            // get online featured and active templates
            string INDEX_FILE = TemplateGlobals.TemplatesIndexFile + TemplateGlobals.TemplatesIndexFileExtension;
            // The index file is downloaded into the temp folder and parsed from there; preview
            // images go into a cache folder under the download path.
            string featuredTemplatesFile = Path.Combine(Globals.GetTempPath(), INDEX_FILE);
            string imageCacheFolder = Path.Combine(Globals.TemplatesLocation.DownloadTemplatePath, TemplateGlobals.ImageCacheFolderName);

            List<Template> onlineTemplates = new List<Template>();

            if (Globals.SearchOnlineTemplates == true)
            {
                if (_lastInternetConnectionCheck == false)
                {
                    // Search templates online GalvaNo has been loaded but without Internet connection
                    _lastInternetConnectionCheck = Globals.DetectInternetConnection();
                }
                if (_lastInternetConnectionCheck == true)
                {
                    try
                    {
                        // If the index download succeeds, templates come from the parsed file;
                        // otherwise they come from TemplatesEngine.ListTemplate.
                        if (Globals.CloudDrive.GetFile(INDEX_FILE, featuredTemplatesFile))
                        {
                            IEnumerable<Template> theOnlineTemplates = TemplatesEngine.GetTemplates(featuredTemplatesFile,
                                                                                                        Globals.AppVersion, imageCacheFolder);
                            foreach (var template in theOnlineTemplates)
                            {
                                if (selection.Category == Globals.GetDisplayName(26454, "All Categories"))
                                {
                                    if (selection.Keywords.Length == 0)
                                    {
                                        onlineTemplates.Add(template);
                                    }
                                    else if (Globals.ListContains(template.Keywords.Split(TemplateGlobals.SPLIT_SEPARATOR).ToList(), selection.Keywords,
                                        StringComparison.OrdinalIgnoreCase))
                                    {
                                        onlineTemplates.Add(template);
                                    }
                                    else if (template.Title.IndexOf(selection.Keywords, StringComparison.OrdinalIgnoreCase) >= 0)
                                    {
                                        onlineTemplates.Add(template);
                                    }
                                }
                                else 
                                {
                                    if (string.IsNullOrEmpty(template.Category) == false &&
                                        Globals.ListContains(template.Category.ToLower().Split(TemplateGlobals.SPLIT_SEPARATOR).ToList(), selection.Category, StringComparison.OrdinalIgnoreCase))
                                    {
                                        if (selection.Keywords.Length == 0)
                                        {
                                            onlineTemplates.Add(template);
                                        }
                                        else if (Globals.ListContains(template.Keywords.Split(TemplateGlobals.SPLIT_SEPARATOR).ToList(), selection.Keywords,
                                            StringComparison.OrdinalIgnoreCase))
                                        {
                                            onlineTemplates.Add(template);
                                        }
                                        else if (template.Title.IndexOf(selection.Keywords, StringComparison.OrdinalIgnoreCase) >= 0)
                                        {
                                            onlineTemplates.Add(template);
                                        }
                                    }
                                }               
                            }
                        }
                        else
                        {
                            onlineTemplates = TemplatesEngine.ListTemplate(selection, (selection.Category == Globals.GetDisplayName(26454, "All Categories")));
                        }
                    }
                    catch (Exception ex)
                    {
                        // Any failure drops all online results and marks the connection as lost,
                        // so only local templates are used and the next search retries.
                        MessageBox.Show(ex.Message);
                        onlineTemplates.Clear();
                        _lastInternetConnectionCheck = false; 
                    }
                }
            }

            string blankProjectName = Globals.GetDisplayName(25021, "Blank Project"); 
            // The featured list is the local set, minus any entry titled as the blank project.
            _allTemplates = GenereateAllTemplates(onlineTemplates, Globals.FeaturedTemplates.Where(item => item.Title != blankProjectName).ToList()); 

            // Two columns, Name and Count, which the grid handlers and DataBindingComplete read by
            // name.
            theCategoryDataTable = new DataTable();
            theCategoryDataTable.Columns.Add("Name", typeof(System.String));
            theCategoryDataTable.Columns.Add("Count", typeof(System.Int32));

            foreach (KeyValuePair<string, long> item in Globals.GetOrderedCategories(_allTemplates))
            {
                // Convert.ToInt32 throws OverflowException if a count is larger than the int
                // range.
                int val = System.Convert.ToInt32(item.Value);
                theCategoryDataTable.Rows.Add(new object[] { item.Key, val });
            }

            // The all-categories row is inserted at index 0 with the total number of templates.
            // Example: 3 local and 5 new online templates give a count of 8.
            DataRow row = theCategoryDataTable.NewRow();
            row["Name"] = Globals.GetDisplayName(26454, "All Categories"); 
            row["Count"] = _allTemplates.Count;
            theCategoryDataTable.Rows.InsertAt(row, 0);

            return theCategoryDataTable;
        }

        /// <summary>
        /// Local templates come first. An online template is added only if no local template has
        /// both the same Title and the same Version. Example: local "Fence" v2 with online "Fence"
        /// v2 and v3 gives local v2 plus online v3. Online duplicates among themselves are kept.
        /// </summary>
        private List<Template> GenereateAllTemplates(List<Template> onlineTemplates, List<Template> localTemplates)
        {
            List<Template> templateList = new List<Template>();  
            templateList.AddRange(localTemplates); 
            foreach (Template onlineTemplate in onlineTemplates)
            {
                Template mineLocalTemplate = localTemplates.FirstOrDefault(item => item.Title == onlineTemplate.Title && item.Version == onlineTemplate.Version);
                if (mineLocalTemplate == null)
                {
                    templateList.Add(onlineTemplate);
                }
            }
            return templateList;  
        }

        /// <summary>
        /// Fills _filteredTemplates for one of four cases, all case-insensitive. If the category is
        /// all categories and there are no keywords, it copies the whole list. If there are
        /// keywords, it keeps templates whose Keywords or Title contain the whole keyword string.
        /// For another category, it keeps templates whose ';'-separated Category list has an exact
        /// match, and adds the keyword test when keywords are given. A null selection leaves the
        /// previous result unchanged.
        /// </summary>
        public void FilterTemplates(Selection selection)
        {
            if(selection == null)
                return; 

            if (selection.Category == Globals.GetDisplayName(26454, "All Categories"))
            {
                if (selection.Keywords.Length == 0)
                {
                    _filteredTemplates = new List<Template>(_allTemplates);
                }
                else
                {
                    // Keywords are matched as one substring, not split into words: "solar roof"
                    // only matches text that contains that exact phrase.
                    _filteredTemplates = _allTemplates.Where(template => template.Keywords.IndexOf(selection.Keywords, StringComparison.OrdinalIgnoreCase) >= 0 ||
                                                    template.Title.IndexOf(selection.Keywords, StringComparison.OrdinalIgnoreCase) >= 0).ToList();
                }
            }
            else
            {
                if (selection.Keywords.Length == 0)
                {
                    _filteredTemplates = _allTemplates.Where(template => template.Category.Split(';').ToList().Contains(selection.Category,
                    StringComparer.OrdinalIgnoreCase)).ToList();
                }
                else
                {
                    _filteredTemplates = _allTemplates.Where(template => template.Category.Split(';').ToList().Contains(selection.Category,
                    StringComparer.OrdinalIgnoreCase) && (template.Keywords.IndexOf(selection.Keywords, StringComparison.OrdinalIgnoreCase) >= 0 ||
                                                    template.Title.IndexOf(selection.Keywords, StringComparison.OrdinalIgnoreCase) >= 0)).ToList();
                }
            }
        }

        void templateSummaryControl_templateUseLocalHandler(object sender, Globals.TemplateEventArgs e)
        {
            // Sends the chosen local template back through DotNetMessage as a new-from-template
            // request.
            DotNetMessage.SendMessageBack(DotNetMessage.DOTNETMESSAGE_NEW_FROMTEMPLATE, 0, e.Template); 
        }

        void templateSummaryControl_templateDownloadedHandler(object sender, Globals.TemplateEventArgs e)
        {
            // A null template means the download produced nothing, so the no-internet label is
            // shown instead of sending a request.
            if(e.Template != null)
            {
                labelNoInternet.Visible = false; 
                DotNetMessage.SendMessageBack(DotNetMessage.DOTNETMESSAGE_NEW_FROMTEMPLATE, 0, e.Template);  
            }
            else
            {
                labelNoInternet.Visible = true; 
            }
        }

        void templateSummaryControl_templatePinnedHandler(object sender, Globals.TemplateEventArgs e)
        {
            // Rebuilds the panel so the pinned template moves to its new place in the order.
            UpdateFlowLayoutPanel(_filteredTemplates); 
        }

        void templateSummaryControl_templateFlashHandler(object sender, Globals.TemplateEventArgs e)
        {
            // Looks up the control to flash by the template's Name.
            Globals.FlashTemplateBackGround(flowLayoutPanelTemplates, e.Template.Name);  
        }

        /// <summary>
        /// A left click picks a category, combined with whatever is in the search box. Highlights
        /// are cleared from every row except the current category's row, then the clicked row is
        /// selected. A new search runs only if the category or the keywords changed, so clicking
        /// the current category again does nothing.
        /// </summary>
        public void dataGridViewCategory_CellMouseUp(object sender, DataGridViewCellMouseEventArgs e)
        {
            if(e.Button == System.Windows.Forms.MouseButtons.Left)
            {
                string cat = dataGridViewCategory.Rows[e.RowIndex].Cells["Name"].Value.ToString();
                string keywords = textBoxSearch.Text;

                // clean up the backcolor for all rows unless it's the currently selected _selection
                foreach (DataGridViewRow row in dataGridViewCategory.Rows)
                {
                    if (row.Cells["Name"].Value.ToString() != _selection.Category)
                    {
                        row.DefaultCellStyle.BackColor = SystemColors.Window;
                        row.Selected = false; 
                    }
                }
                dataGridViewCategory.Rows[e.RowIndex].Selected = true;

                if (_selection.Category != cat || _selection.Keywords != keywords)
                {
                    _selection.Category = cat;
                    _selection.Keywords = keywords;
                    this.Selection = _selection;
                }
            }
        }

        private void dataGridViewCategory_CellMouseEnter(object sender, DataGridViewCellEventArgs e)
        {
            // Hover highlight. Negative indexes belong to headers; the current category's row is
            // skipped so its selection color stays.
            if (e.RowIndex >= 0 && e.ColumnIndex >= 0 && dataGridViewCategory.Rows[e.RowIndex].Cells["Name"].Value.ToString() != _selection.Category)
            {
                dataGridViewCategory.Rows[e.RowIndex].DefaultCellStyle.BackColor = Color.LightSkyBlue; // change the mouseOver cell's backcolor
            }
        }

        private void dataGridViewCategory_CellMouseLeave(object sender, DataGridViewCellEventArgs e)
        {
            if (e.RowIndex >= 0 && e.ColumnIndex >= 0 && dataGridViewCategory.Rows[e.RowIndex].Cells["Name"].Value.ToString() != _selection.Category)
            {
                dataGridViewCategory.Rows[e.RowIndex].DefaultCellStyle.BackColor = SystemColors.Window; // change the mouseOver cell's backcolor
            }
        }

        /// <summary>
        /// Lets a host trigger the same search as pressing Enter in the box.
        /// </summary>
        public void EnterKeyPressed()
        {
            ButtonSearchClicked(textBoxSearch.Text); 
        }
 
        /// <summary>
        /// After each rebind, Count is right-aligned and the first row is selected whose Name
        /// occurs anywhere in the current category, ignoring case. Example: with category
        /// "Roofing", a row named "Roof" that comes earlier would be the one selected.
        /// </summary>
        private void dataGridViewCategory_DataBindingComplete(object sender, DataGridViewBindingCompleteEventArgs e)
        {
            this.dataGridViewCategory.Columns["Count"].DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight;
            foreach (DataGridViewRow row in dataGridViewCategory.Rows)
            {
                if (_selection.Category.IndexOf(row.Cells["Name"].Value.ToString(), StringComparison.OrdinalIgnoreCase) >= 0)
                {
                    row.Selected = true;
                    break;
                }
            }
        }

        /// <summary>
        /// The ordered list is rebuilt on every call so it matches the panel order. If currTemplate
        /// is not in the list, IndexOf gives -1, so the first template is returned. An empty list
        /// gives -1 &lt; -1, which is false, so the result is null.
        /// </summary>
        public Template GetNextTemplate(Template currTemplate)
        {
            Template foundTemplate = null;

            List<Template> theFilteredTemplates = Globals.GetOrderedTemplateList(_filteredTemplates); 
            int index = theFilteredTemplates.IndexOf(currTemplate);
            if (index < theFilteredTemplates.Count - 1)
            {
                foundTemplate = theFilteredTemplates[index + 1];
            }
            return foundTemplate;
        }

        /// <summary>
        /// Returns null for the first template and for a template not in the list, since IndexOf
        /// gives -1 for it.
        /// </summary>
        public Template GetPreviousTemplate(Template currTemplate)
        {
            Template foundTemplate = null;

            List<Template> theFilteredTemplates = Globals.GetOrderedTemplateList(_filteredTemplates); 
            int index = theFilteredTemplates.IndexOf(currTemplate);
            if (index > 0)
            {
                foundTemplate = theFilteredTemplates[index - 1];
            }
            return foundTemplate;
        }

        /// <summary>
        /// Uses the same test as GetNextTemplate, so it also returns true for a template not in the
        /// list when the list is not empty.
        /// </summary>
        public bool HasNextTemplate(Template currTemplate)
        {
            bool ret = false;

            List<Template> theFilteredTemplates = Globals.GetOrderedTemplateList(_filteredTemplates); 
            int index = theFilteredTemplates.IndexOf(currTemplate);
            if (index < theFilteredTemplates.Count - 1)
            {
                ret = true;
            }
            return ret;
        }

        /// <summary>
        /// True only when currTemplate is in the list and is not the first one.
        /// </summary>
        public bool HasPreviousTemplate(Template currTemplate)
        {
            List<Template> theFilteredTemplates = Globals.GetOrderedTemplateList(_filteredTemplates);  
            int index = theFilteredTemplates.IndexOf(currTemplate);
            if (index > 0)
            {
                return true;
            }
            return false;
        }
    }
}
