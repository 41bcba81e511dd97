/*
 * Shows one tab of templates at a time, as summary tiles taken from either the featured or the
 * personal list in Globals, with a search box and a row of suggested-search buttons above them.
 * Initialize loads both lists from their disk locations, builds the tiles for the current tab and
 * then builds the suggestion row. Changing TemplateEnum rebuilds the tiles. Every search path
 * builds a Selection and hands it to SearchClicked, which forwards it to whichever master control
 * the constructor received. The public navigation methods find a template's neighbours in the
 * ordered list of the active tab, so they follow the same order as the tiles.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using TPDotNetDll.Templates;
using static TPDotNetDll.Templates.TemplateGlobals;
using static TPDotNetDll.Utility;

namespace GalvaNo
{
    public partial class StartControl : UserControl, ITemplateContainer
    {
        /// <summary>
        /// Starts at the enum's default value; FillFlowLayoutPanelTemplates shows the personal list
        /// for every value other than FEATURED.
        /// </summary>
        private TEMPLATES_TYPE _templateEnum;

        /// <summary>
        /// Setting the value it already holds does nothing, so the tiles are rebuilt only when the
        /// tab really changes.
        /// </summary>
        public TEMPLATES_TYPE TemplateEnum 
        { 
            get
            {
                return _templateEnum;
            }
            set
            {
                if (_templateEnum != value)
                {
                    _templateEnum = value;
                    FillFlowLayoutPanelTemplates();
                }
            }
        }

        /// <summary>
        /// Only one of these two is set, depending on which constructor ran; SearchClicked picks
        /// its route by checking which one is non-null.
        /// </summary>
        private NewMasterControl _newMasterControl;
        private StartMasterControl _startMasterControl;
        /// <summary>
        /// These flags mark which tab button is drawn as selected, so the hover handlers leave its
        /// blue colour alone; both start false.
        /// </summary>
        public bool ButtonFeaturedClicked { get; set; }
        public bool ButtonPersonalClicked { get; set; }

        public StartControl(NewMasterControl newMasterControl)
        {
            // InitializeComponent must run before Initialize, because Initialize writes to the
            // designer-created controls.
            InitializeComponent();
            _newMasterControl = newMasterControl;
            Initialize();
        }

        /// <summary>
        /// With this host, a search first switches the host's master control to the new-file view
        /// and then forwards the Selection there.
        /// </summary>
        public StartControl( StartMasterControl startMasterControl )
        {
            InitializeComponent();
            _startMasterControl = startMasterControl;
            Initialize();
        }

        /// <summary>
        /// Order matters: FillTemplates fills the Globals lists that FillFlowLayoutPanelTemplates
        /// reads, so swapping those two calls would draw stale or empty tiles.
        /// </summary>
        public void Initialize()
        {
            SetControlValues();
            FillTemplates();
            FillFlowLayoutPanelTemplates();
            FillSuggestSeachButtons();
            EnableDisableControls();
        }

        private void SetControlValues()
        {
            // Replaces the designer's Arial font with the system menu font family at 10 points.
            textBoxSearch.Font = new Font(SystemFonts.MenuFont.FontFamily, 10);
            // Placeholder text. It is recognised later only by comparing Text against this same
            // display string, so every use of id 26424 must keep the same fallback text.
            textBoxSearch.Text = Globals.GetDisplayName(26424, "Click magnifying glass to show all or search for specific templates");
            textBoxSearch.ForeColor = Color.Gray;
            textBoxSearch.GotFocus += new System.EventHandler(textBoxSearch_GotFocus);
            textBoxSearch.LostFocus += new System.EventHandler(textBoxSearch_LostFocus);
            buttonFeatured.Text = Globals.GetDisplayName(26426, "FEATURED");
            buttonPersonal.Text = Globals.GetDisplayName(26427, "PERSONAL");

            TPDotNetDll.Utility.Image.AdjustButtonImageSize( buttonSearch, -1.0f ); // set size to height of buttonSeach
        }

        private void textBoxSearch_GotFocus(object sender, System.EventArgs e)
        {
            RemovePlaceHolderString();
        }

        private void textBoxSearch_LostFocus(object sender, System.EventArgs e)
        {
            SetPlaceHolderString();
        }

        private void SetPlaceHolderString()
        {
            // Only an empty box gets the placeholder back; a box holding only spaces keeps its
            // text.
            if (textBoxSearch.Text == "")
            {
                textBoxSearch.Text = Globals.GetDisplayName(26424, "Click magnifying glass to show all or search for specific templates");
                textBoxSearch.ForeColor = Color.Gray;
            }
        }

        private void RemovePlaceHolderString()
        {
            // Text that equals the placeholder is treated as the placeholder, even if the user
            // typed it in.
            if (textBoxSearch.Text == Globals.GetDisplayName(26424, "Click magnifying glass to show all or search for specific templates"))
            {
                textBoxSearch.Text = "";
                textBoxSearch.ForeColor = SystemColors.WindowText;
            }
        }

        private void FillTemplates()
        {
            FillFeaturedTemplates();
            FillPersonalTemplates();
        }

        private void FillFeaturedTemplates()
        {
            // Clearing first lets TemplateDownloaded call this again without duplicating entries.
            Globals.FeaturedTemplates.Clear();

            // create the new blank project template
            Template tempBlankTemplate = new Template();
            // The blank project is built in memory, not read from disk, and is always the first
            // entry, ahead of every file-based template.
            tempBlankTemplate.Type = TEMPLATE_TYPE.INTERNAL;
            tempBlankTemplate.Name = Globals.GetDisplayName(25021, "Blank Project");
            tempBlankTemplate.Title = tempBlankTemplate.Name;
            Globals.FeaturedTemplates.Add(tempBlankTemplate);

            // add the templates found in the featured template locations
            Globals.FeaturedTemplates.AddRange(GetTemplateList(Globals.TemplatesLocation.FeaturedTemplateLocation));
        }

        private void FillPersonalTemplates()
        {
            // Clear empties the existing list object; the field is then pointed at a newly built
            // list, so any other holder of the old reference sees it empty.
            Globals.PersonalTemplates.Clear();

            Globals.PersonalTemplates = GetTemplateList(Globals.TemplatesLocation.PersonalTemplateLocation);
        }

        /// <summary>
        /// Walks each location recursively, parses every file whose name ends in TemplateExtension,
        /// sets its type, and keeps only the first template seen for each Title and Version pair.
        /// For example, "Drone" version 1 found in two locations is added once, from the earlier
        /// location, while "Drone" version 1 and version 2 are both kept.
        /// </summary>
        private List<Template> GetTemplateList(List<string> templatePathList)
        {
            List<Template> templateList = new List<Template>();

            // search each candidate template location
            foreach (string templatePath in templatePathList)
            {
                // A missing location is skipped without an error; if no location exists, the
                // result is an empty list.
                if (Directory.Exists(templatePath))
                {
                    // loop for each template file within this location
                    string[] templateFiles = Directory.GetFiles( templatePath, System.String.Concat( "*", TemplateExtension ), SearchOption.AllDirectories );
                    foreach (string filePath in templateFiles)
                    {
                        // create a template 
                        Template template = ParseTemplateFromFile(filePath);

                        // adjust the type if it has been downloaded
                        if (Globals.TemplatesLocation.IsDownloadedTemplate(template.LocalPath))
                        {
                            // The type comes from where the file sits: a path inside the download
                            // area marks it DOWNLOADED, and any other path marks it COMMON.
                            template.Type = TEMPLATE_TYPE.DOWNLOADED;
                        }
                        else
                        {
                            template.Type = TEMPLATE_TYPE.COMMON;
                        }

                        // only add unique templates
                        if (templateList.FirstOrDefault(item => item.Title == template.Title && item.Version == template.Version) == null)
                        {
                            templateList.Add(template);
                        }
                    }
                }
            }

            return templateList;
        }

        /// <summary>
        /// Returns the same five fixed category names on every call.
        /// </summary>
        private List<String> GetSuggestSearchCateoryList(List<Template> templates)
        {
            return new List<string> { "Aircraft", "Unmanned Air Vehicles", "Ships and Maritime",
                                      "Electronics", "Surface Vehicles" };
        }
          
        /// <summary>
        /// Rebuilds the suggestion row from scratch: a bold label, then one button for each
        /// category, up to Globals.MaxSuggestedSeachesNum. With a limit of 3 only the first three
        /// categories appear; with 5 or more all five appear; with 0 or less only the label
        /// remains.
        /// </summary>
        private void FillSuggestSeachButtons()
        {
            flowLayoutPanelSuggestedSearches.Controls.Clear();

            Label suggestedText = new Label();
            suggestedText.Text = Globals.GetDisplayName( 26423, "Suggested searches:" );
            suggestedText.AutoSize = true;
            suggestedText.Margin = new Padding(3, 7, 3, 3);
            suggestedText.Font = new Font(SystemFonts.MenuFont.FontFamily, 9, FontStyle.Bold);
            suggestedText.ForeColor = Color.DimGray;
            suggestedText.BackColor =  Color.Transparent;

            flowLayoutPanelSuggestedSearches.Controls.Add(suggestedText);

            var categoryList = GetSuggestSearchCateoryList(Globals.FeaturedTemplates).Take(Globals.MaxSuggestedSeachesNum);

            foreach (String category in categoryList)
            {
                Button categoryButton = new Button();
                categoryButton.Text = category.ToString();
                categoryButton.Tag = categoryButton.Text;
                categoryButton.FlatStyle = FlatStyle.Flat;
                categoryButton.FlatAppearance.BorderSize = 0;
                categoryButton.AutoSize = true;
                categoryButton.FlatAppearance.MouseDownBackColor = Color.Transparent;
                categoryButton.FlatAppearance.MouseOverBackColor = Color.Transparent;
                // The shared hover handlers add or remove an underline, and the button stays bold
                // either way.
                categoryButton.MouseEnter += new System.EventHandler(button_MouseEnter);
                categoryButton.MouseLeave += new System.EventHandler(button_MouseLeave);
                categoryButton.Click += new System.EventHandler(buttonSuggestedSearch_Click);
                categoryButton.Font = new Font(SystemFonts.MenuFont.FontFamily, 9, FontStyle.Bold);
                categoryButton.ForeColor = Color.DimGray;
                categoryButton.BackColor = Color.Transparent;

                flowLayoutPanelSuggestedSearches.Controls.Add(categoryButton);
            }
        }

        void button_MouseLeave(object sender, EventArgs e)
        {
            Button button = (Button)sender;
            // Each hover change builds a new Font from the current one rather than editing it,
            // because a Font's style cannot be changed in place.
            button.Font = new Font(button.Font, FontStyle.Bold);
        }

        void button_MouseEnter(object sender, EventArgs e)
        {
            Button button = (Button)sender;
            button.Font = new Font(button.Font, FontStyle.Bold | FontStyle.Underline);
        }

        private void buttonSuggestedSearch_Click(object sender, EventArgs e)
        {
            // The button's text becomes the category and the box's current text becomes the
            // keywords; SearchClicked strips the placeholder.
            Button button = (Button)sender;
            Selection selection = new Selection(button.Text, textBoxSearch.Text);

            SearchClicked(selection);
        }

        /// <summary>
        /// Removes the suggestion buttons but keeps the label.
        /// </summary>
        private void RemoveAllButtons()
        {
            List<Control> controlList = new List<Control>();

            // The buttons are collected first and removed afterwards, because removing from
            // Controls while enumerating it would change the collection during the loop.
            foreach(Control control  in flowLayoutPanelSuggestedSearches.Controls)
            {
                if (control is Button)
                {
                    controlList.Add(control);
                }
            }

            foreach (Control control in controlList)
            {
                flowLayoutPanelSuggestedSearches.Controls.Remove(control);
            }
        }

        /// <summary>
        /// Clicking the tab that is already active returns at once, so its colours and the selected
        /// title stay as they are.
        /// </summary>
        private void buttonFeatured_Click(object sender, EventArgs e)
        {
            if (TemplateEnum == TEMPLATES_TYPE.FEATURED)
            {
                return;
            }

            // The setter rebuilds the tiles for the featured list.
            TemplateEnum = TEMPLATES_TYPE.FEATURED;
            buttonFeatured.ForeColor = Color.Blue;
            ButtonFeaturedClicked = true;
            ButtonPersonalClicked = false;
            buttonPersonal.ForeColor = Color.Black;
            // The tile list has just changed, so the globally remembered selection is cleared.
            Globals.CurrentlySelectedTemplateTitle = "";
        }

        private void buttonPersonal_Click(object sender, EventArgs e)
        {
            if (TemplateEnum == TEMPLATES_TYPE.PERSONAL)
            {
                return;
            }

            TemplateEnum = TEMPLATES_TYPE.PERSONAL;
            buttonPersonal.ForeColor = Color.Blue;
            ButtonPersonalClicked = true;
            ButtonFeaturedClicked = false;
            buttonFeatured.ForeColor = Color.Black;
            Globals.CurrentlySelectedTemplateTitle = "";
        }

        /// <summary>
        /// Only the featured list is reloaded from disk; the personal list keeps its earlier
        /// contents.
        /// </summary>
        public void TemplateDownloaded()
        {
            FillFeaturedTemplates();
            FillFlowLayoutPanelTemplates();
        }

        private void FillFlowLayoutPanelTemplates()
        {
            flowLayoutPanelTemplates.Controls.Clear();
            if (TemplateEnum == TEMPLATES_TYPE.FEATURED)
            {
                UpdateFlowLayoutPanel(Globals.FeaturedTemplates);
            }
            else
            {
                UpdateFlowLayoutPanel(Globals.PersonalTemplates);
            }
        }

        private void buttonSearch_Click(object sender, EventArgs e)
        {
            // The magnifying glass searches all categories with whatever the box holds.
            Selection selection = new Selection( Globals.GetDisplayName( 26454, "All Categories" ), textBoxSearch.Text);

            SearchClicked(selection);
        }

        /// <summary>
        /// A null Selection is ignored. Placeholder keywords become empty, so searching from an
        /// untouched box matches every template.
        /// </summary>
        private void SearchClicked(Selection selection)
        {
            if (selection == null)
            {
                return;
            }

            if (selection.Keywords == Globals.GetDisplayName(26424, "Click magnifying glass to show all or search for specific templates"))
            {
                selection.Keywords = "";
            }

            // The wait cursor covers the switch to the results view.
            this.Cursor = Cursors.WaitCursor;

            if (_newMasterControl != null)
            {
                _newMasterControl.SwitchControls(selection);
            }
            else if (_startMasterControl != null)
            {
                // The host is switched to the new-file view first, because its NewMasterControl is
                // fetched only afterwards. If either lookup returns null, nothing is forwarded and
                // only the cursor is reset.
                _startMasterControl.MasterControl.MaserControlChanged(typeof(FileMasterControl), Globals.FILECONTROL_TYPE.NEW);
                FileMasterControl fileMasterControl = _startMasterControl.MasterControl.GetFileMasterControl();
                if (fileMasterControl != null)
                {
                    NewMasterControl newMasterControl = fileMasterControl.GetNewMasterControl();

                    if (newMasterControl != null)
                    {
                        newMasterControl.SwitchControls(selection);
                    }
                }
            }

            this.Cursor = Cursors.Default;
        }

        /// <summary>
        /// Public so that callers can pass any list, such as filtered results. Pinned status is
        /// refreshed on those templates before they are ordered and turned into tiles.
        /// </summary>
        public void UpdateFlowLayoutPanel(List<Template> filteredTemplates)
        {
            flowLayoutPanelTemplates.Controls.Clear();

            // set the templates pinned status first
            Globals.UpdateTemplatesPinnedInformation(filteredTemplates);


            // create a collection of the Templates of interest, dependent on the Tab selected
            foreach (var template in Globals.GetOrderedTemplateList(filteredTemplates))
            {
                // Each tile receives this control and has five of its events wired to the handlers
                // below.
                TemplateSummaryControl templateSummaryControl = new TemplateSummaryControl(template, this);
                templateSummaryControl.templateDownloadedHandler += new TemplateSummaryControl.TemplateDownloadedHandler(templateSummaryControl_templateDownloadedHandler);
                templateSummaryControl.templateUseLocalHandler += new TemplateSummaryControl.TemplateUseLocalHandler(templateSummaryControl_templateUseLocalHandler);
                templateSummaryControl.templatePinnedHandler += new TemplateSummaryControl.TemplatePinnedHandler(templateSummaryControl_templatePinnedHandler);
                templateSummaryControl.templateFlashHandler += new TemplateSummaryControl.TemplateFlashHandler(templateSummaryControl_templateFlashHandler);
                templateSummaryControl.controlClicked += new TemplateSummaryControl.ControlClickedHandler(templateSummaryControl_controlClicked);

                flowLayoutPanelTemplates.Controls.Add(templateSummaryControl);
            }
            // Update forces the panel to repaint immediately, instead of waiting for the next
            // paint message.
            flowLayoutPanelTemplates.Update();
        }

        void templateSummaryControl_controlClicked(object sender, EventArgs e)
        {
            // After a tile is clicked, every tile's background is recoloured.
            Globals.UpdateTemplateSummaryControlsBackgroundColor(flowLayoutPanelTemplates);
        }

        void templateSummaryControl_templateUseLocalHandler(object sender, Globals.TemplateEventArgs e)
        {
            // Using a local copy and finishing a download both send the same new-from-template
            // message with the template.
            DotNetMessage.SendMessageBack(DotNetMessage.DOTNETMESSAGE_NEW_FROMTEMPLATE, 0, e.Template);
        }

        void templateSummaryControl_templateDownloadedHandler(object sender, Globals.TemplateEventArgs e)
        {
            DotNetMessage.SendMessageBack(DotNetMessage.DOTNETMESSAGE_NEW_FROMTEMPLATE, 0, e.Template);
        }

        /// <summary>
        /// A pin change can change the order, so the whole active tab is redrawn from its full
        /// list; tiles shown from a filtered list are replaced by the full list.
        /// </summary>
        void templateSummaryControl_templatePinnedHandler(object sender, Globals.TemplateEventArgs e)
        {
            // update our Tabs
            if (TemplateEnum == TEMPLATES_TYPE.FEATURED)
            {
                UpdateFlowLayoutPanel(Globals.FeaturedTemplates);
            }
            else 
            {
                UpdateFlowLayoutPanel(Globals.PersonalTemplates);
            }
        }

        void templateSummaryControl_templateFlashHandler(object sender, Globals.TemplateEventArgs e)
        {
            // The tile to flash is found by the template's name.
            Globals.FlashTemplateBackGround(flowLayoutPanelTemplates, e.Template.Name);
        }

        private void buttonFeatured_MouseEnter(object sender, EventArgs e)
        {
            // The hover colour applies only while this tab is not selected, so the selected tab's
            // blue stays.
            if (ButtonFeaturedClicked != true)
            {
                buttonFeatured.ForeColor = Color.DarkTurquoise;
            }
        }

        private void buttonFeatured_MouseLeave(object sender, EventArgs e)
        {
            if (ButtonFeaturedClicked != true)
            {
                buttonFeatured.ForeColor = Color.Black;
            }
        }

        private void buttonPersonal_MouseEnter(object sender, EventArgs e)
        {
            if (ButtonPersonalClicked != true)
            {
                buttonPersonal.ForeColor = Color.DarkTurquoise;
            }
        }

        private void buttonPersonal_MouseLeave(object sender, EventArgs e)
        {
            if (ButtonPersonalClicked != true)
            {
                buttonPersonal.ForeColor = Color.Black;
            }
        }

        /// <summary>
        /// Always enables the search panel and shows the suggestion row.
        /// </summary>
        private void EnableDisableControls()
        {
            panelSearch.Enabled = true;
            flowLayoutPanelSuggestedSearches.Visible = true;
        }

        private void textBoxSearch_KeyPress(object sender, KeyPressEventArgs e)
        {
            // Enter ('\r') searches exactly like the magnifying glass; every other key is typed as
            // normal.
            if (e.KeyChar == '\r')
            {
                Selection selection = new Selection(Globals.GetDisplayName(26454, "All Categories"), textBoxSearch.Text);

                SearchClicked(selection);
            }
        }

        /// <summary>
        /// Public entry for hosts that catch the Enter key themselves.
        /// </summary>
        public void EnterKeyPressed()
        {
            Selection selection = new Selection(Globals.GetDisplayName(26454, "All Categories"), textBoxSearch.Text);

            SearchClicked(selection);
        }

        private void tableLayoutPanelNewControl_MouseDown(object sender, MouseEventArgs e)
        {
            MouseDownToResetPlaceHolderString();
        }

        private void flowLayoutPanelTemplates_MouseDown(object sender, MouseEventArgs e)
        {
            MouseDownToResetPlaceHolderString();
        }

        public void MouseDownToResetPlaceHolderString()
        {
            // Restores the placeholder if the box is empty, then clears ActiveControl so the box
            // loses focus and the caret goes away.
            SetPlaceHolderString();
            this.ActiveControl = null;
        }

        /// <summary>
        /// Finds the template after currTemplate in the ordered list of the active tab, or null at
        /// the end. With three templates and the current one at index 1, it returns index 2; at
        /// index 2 it returns null. If currTemplate is not in the list, IndexOf gives -1 and the
        /// first template is returned.
        /// </summary>
        public Template GetNextTemplate(Template currTemplate)
        {
            Template nextTemplate = null;
            List<Template> templates = Globals.FeaturedTemplates;
            if (TemplateEnum != TEMPLATES_TYPE.FEATURED)
            {
                templates = Globals.PersonalTemplates;
            }

            List<Template> orderedTemplates = Globals.GetOrderedTemplateList(templates);
            int index = orderedTemplates.IndexOf(currTemplate);
            if (index < orderedTemplates.Count - 1)
            {
                nextTemplate = orderedTemplates[index + 1];
            }
            return nextTemplate;
        }

        /// <summary>
        /// Returns null when currTemplate is first or not in the list, because IndexOf then gives 0
        /// or -1.
        /// </summary>
        public Template GetPreviousTemplate(Template currTemplate)
        {
            Template prevTemplate = null;
            List<Template> templates = Globals.FeaturedTemplates;
            if (TemplateEnum != TEMPLATES_TYPE.FEATURED)
            {
                templates = Globals.PersonalTemplates;
            }

            List<Template> orderedTemplates = Globals.GetOrderedTemplateList(templates);
            int index = orderedTemplates.IndexOf(currTemplate);
            if (index > 0)
            {
                prevTemplate = orderedTemplates[index - 1];
            }
            return prevTemplate;
        }

        /// <summary>
        /// A template that is not in the list gives -1, so this returns true whenever the list is
        /// not empty; an empty list gives -1 &lt; -1, which is false.
        /// </summary>
        public bool HasNextTemplate(Template currTemplate)
        {
            List<Template> templates = Globals.FeaturedTemplates;
            if (TemplateEnum != TEMPLATES_TYPE.FEATURED)
            {
                templates = Globals.PersonalTemplates;
            }

            List<Template> orderedTemplates = Globals.GetOrderedTemplateList(templates);
            if (orderedTemplates.IndexOf(currTemplate) < orderedTemplates.Count - 1)
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Returns false both for the first template and for one not found in the list.
        /// </summary>
        public bool HasPreviousTemplate(Template currTemplate)
        {
            List<Template> templates = Globals.FeaturedTemplates;
            if (TemplateEnum != TEMPLATES_TYPE.FEATURED)
            {
                templates = Globals.PersonalTemplates;
            }

            List<Template> orderedTemplates = Globals.GetOrderedTemplateList(templates);
            if (orderedTemplates.IndexOf(currTemplate) > 0)
            {
                return true;
            }
            return false;
        }
    }
}
