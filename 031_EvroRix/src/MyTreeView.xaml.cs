/*
 * Builds and reads back a filter tree from the DataTable inside a MyDataStruct. Assigning
 * DataSource rebuilds the tree. The tree holds a Keyword entry, optional group header rows, and
 * one node per consecutive run of rows sharing a name and value type. Each node's children are
 * check boxes for text values, or from/to text boxes for numbers and dates, built from code-made
 * templates with named parts. GetUpdatedItems later finds those named parts again and turns the
 * user's input into ParentItem/ChildItem pairs, using the counts kept in Tag to strip the "
 * (count)" suffixes from displayed text.
 */
using System;
using System.Data;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Markup;
using System.Windows.Input;
using System.Windows.Media.Imaging;
using EvroRix;
using static System.Windows.StaticResourceExtension;

namespace EvroRix
{
    /// <summary>
    /// Interaction logic for MyTreeView.xaml
    /// </summary>
    public partial class MyTreeView : UserControl
    {
        /// <summary>
        /// Starts as a fresh instance so DataSource returns an object before any assignment.
        /// Assigning null through the setter would make UpdateContext throw when it reads
        /// FilterConditions.
        /// </summary>
        MyDataStruct m_ds = new MyDataStruct();

        public MyTreeView()
        {
            InitializeComponent();
            // The license check runs once at construction, after the XAML parts exist.
            SetDefaultValues();
        }

        /// <summary>
        /// Disabling the UserControl also disables every descendant in WPF, so an unlicensed
        /// install gets a tree the user cannot interact with.
        /// </summary>
        public void SetDefaultValues()
        {
            if (ApplicationSpace.IsLicensed == true)
                this.IsEnabled = true;
            else
                this.IsEnabled = false;
        }

        /// <summary>
        /// Hands out the live inner tree, so callers see and can change the same items this class
        /// builds.
        /// </summary>
        public TreeView GetTreeView()
        {
            return this.treeView1;
        }

        public MyDataStruct DataSource
        {
            get { return m_ds; }
            // Every assignment rebuilds the tree immediately, even when the same object is
            // assigned again.
            set { m_ds = value; UpdateContext(); }
        }

        private void UpdateContext()
        {
            GlobalDefinitions.FilterConditions filterConditions = m_ds.FilterConditions;
            // A null SelectedCategory also differs from string.Empty, so it returns early too.
            // Either way the existing tree is left untouched, not cleared.
            if (filterConditions != null && filterConditions.SelectedCategory != string.Empty)
                return;

            //Clear items from the tree.
            treeView1.Items.Clear();

            DataTable dt = (DataTable)m_ds.DataSource;

            // The tree has already been cleared here, so a null table leaves it completely empty,
            // without even the Keyword node.
            if (dt == null)
                return;

            // Without filter conditions, grouping is off and the GroupName column is never read.
            bool typeGrouping = filterConditions != null && filterConditions.TypeGrouping;
            // Templates 1 and 3 are identical plain-text headers. Template 2 adds the spyglass
            // icon and is swapped in for text-valued parent nodes.
            System.Windows.DataTemplate headerTemplate1 = GetHeaderDataTemplate(false);
            System.Windows.DataTemplate headerTemplate3 = GetHeaderDataTemplate(false);
            System.Windows.DataTemplate headerTemplate2 = GetHeaderDataTemplate(true);

            // The date and number templates hold no row data, so one instance of each is shared by
            // every input item. Text templates are made per row because the value text is baked
            // into them.
            System.Windows.Controls.ControlTemplate dateChildControlTemplate = GetDateChildControlTemplate();
            System.Windows.Controls.ControlTemplate numberChildControlTemplate = GetNumberChildControlTemplate();
            // The Keyword node is always the first top-level item. GetKeywordTextBoxControl finds
            // it by this exact header and its single child.
            TreeViewItem keyword_TreeViewItem = new TreeViewItem();
            keyword_TreeViewItem.HeaderTemplate = headerTemplate1;
            keyword_TreeViewItem.Header = "Keyword";
            keyword_TreeViewItem.FontWeight = System.Windows.FontWeights.Bold;
            var keywordControlTemplate = GetKeywordControlTemplate();

            TreeViewItem keyword_TreeViewItem2 = new TreeViewItem();
            // The child gets its own template instance, with a text box named "Keyword" and a
            // spyglass icon.
            keyword_TreeViewItem2.Template = GetKeywordControlTemplate();
            keyword_TreeViewItem2.FontWeight = FontWeights.Regular;
            keyword_TreeViewItem.Items.Add(keyword_TreeViewItem2);
            treeView1.Items.Add(keyword_TreeViewItem);   // let users to add a keyword

            // childTreeViewItem is the pending node for the current name/type run. It is only
            // appended to the tree when the next run starts, or after the loop ends.
            List<string> groupName_list = new List<string>();
            TreeViewItem childTreeViewItem = null;
            TreeViewItem keywordTreeViewItem = null;
            string itemName = "";
            // -1 and "" make the first row always start a new node, unless a row really has that
            // name and type.
            int itemValueType = -1;
            bool newItem = false;
            bool newGroup = false;

            // Rows must arrive sorted so that equal name and type pairs are adjacent. For example,
            // (Color,Text,Red),(Color,Text,Blue),(Size,Number) gives one Color node with two check
            // boxes, then a Size node with one range input. Unsorted Color rows would produce two
            // separate Color nodes.
            foreach (DataRow dr in dt.Rows)
            {
                int valueType = 0;

                // ValueType wins when both columns exist. A table with neither column stops the
                // build with an exception.
                if (dt.Columns.Contains("ValueType"))
                {
                    valueType = Convert.ToInt32(dr["ValueType"]);
                }
                else if (dt.Columns.Contains("Type"))
                {
                    valueType = Convert.ToInt32(dr["Type"]);    //base table
                }
                else
                    throw new System.Exception("Can't find the type or value type column!!!");
                // Name and ItemCount are required columns, and the DataRow indexer throws if
                // either is missing.
                string name = dr["Name"].ToString();
                string itemCount = dr["ItemCount"].ToString();
                string groupName = "";

                //Add new parent node: groupName
                if (typeGrouping == true)
                {
                    groupName = dr["GroupName"].ToString();
                }
                // Each distinct GroupName gets only one header. If a group's rows are not
                // contiguous, later rows of that group appear after whichever header was added
                // most recently.
                if (!(groupName_list.Contains(groupName)) & (typeGrouping == true))
                {
                    groupName_list.Add(groupName);
                    newGroup = true;
                    keywordTreeViewItem = null;
                    keywordTreeViewItem = new TreeViewItem();
                    keywordTreeViewItem.HeaderTemplate = headerTemplate1;
                    keywordTreeViewItem.Header = groupName;
                    keywordTreeViewItem.FontWeight = System.Windows.FontWeights.Bold;
                }

                //Add new parent node: name, but don't add the node (will add nodes outside of the loop)
                if ((itemName != name) || (itemValueType != valueType))
                {
                    newItem = true;
                }

                //Add group node if previous group doesn't contains child items
                if (newGroup)
                {
                    newGroup = false;
                    if (keywordTreeViewItem != null)
                    {
                        if (childTreeViewItem != null)
                        {
                            this.treeView1.Items.Add(childTreeViewItem);
                            childTreeViewItem = null;
                        }
                        // Forces a fresh item node, so an item whose name matches the last one in
                        // the previous group is not merged across the header.
                        newItem = true;
                        this.treeView1.Items.Add(keywordTreeViewItem);
                    }
                }

                //Add parent item node if previous parent doesn't contains child items
                if (newItem)
                {
                    // Flushes the finished node for the previous run and starts an empty one for
                    // this row.
                    newItem = false;
                    if (childTreeViewItem != null)
                        this.treeView1.Items.Add(childTreeViewItem);

                    childTreeViewItem = new TreeViewItem();
                    childTreeViewItem.HeaderTemplate = headerTemplate3;
                }

                // Remembers the key of this run, so the next row can tell whether it continues the
                // run.
                itemName = name;
                itemValueType = valueType;

                // Text rows add one check box child per row. The parent header shows the bare
                // name, and the leaf carries the count in its Tag. For example, value "Red" with
                // count 3 shows "Red (3)" with Tag "3".
                if (ApplicationSpace.Workspace.DataTypes.ValueTypeToDataTypeDict[valueType] == typeof(string))//string data type -> checkbox treeview
                {
                    string value = dr["Value"].ToString();
                    childTreeViewItem.Header = name;
                    childTreeViewItem.FontWeight = FontWeights.Regular;

                    TreeViewItem treeItem = new TreeViewItem();
                    string val = value + " (" + itemCount + ")";
                    treeItem.Template = GetTextChildControlTemplate(val);
                    treeItem.Header = value + " (" + itemCount + ")";
                    treeItem.Tag = itemCount;
                    treeItem.FontWeight = FontWeights.Regular;
                    childTreeViewItem.Items.Add(treeItem);
                    // Text-valued parents switch to the header template that carries the spyglass
                    // icon.
                    childTreeViewItem.HeaderTemplate = headerTemplate2;
                }
                else if (ApplicationSpace.Workspace.DataTypes.ValueTypeToDataTypeDict[valueType] == typeof(System.DateTime))
                {
                    // Date and number parents show the count in their header and store it in Tag,
                    // so RemoveItems and GetUpdatedItemsHelper can strip " (3)" back to the bare
                    // name.
                    childTreeViewItem.Header = dr["Name"]?.ToString() + " (" + itemCount + ")";
                    childTreeViewItem.Tag = itemCount;
                    childTreeViewItem.FontWeight = FontWeights.Regular;
                    TreeViewItem treeItem = new TreeViewItem();
                    treeItem.Template = dateChildControlTemplate;
                    // The input template has no content presenter, so this header is never
                    // displayed. It only labels the item.
                    treeItem.Header = name + "_input";
                    treeItem.FontWeight = FontWeights.Regular;
                    childTreeViewItem.Items.Add(treeItem);
                }
                else if (ApplicationSpace.Workspace.DataTypes.ValueTypeToDataTypeDict[valueType] == typeof(double) ||
                         ApplicationSpace.Workspace.DataTypes.ValueTypeToDataTypeDict[valueType] == typeof(long))
                {
                    childTreeViewItem.Header = dr["Name"]?.ToString() + " (" + itemCount + ")";

                    childTreeViewItem.Tag = itemCount;
                    childTreeViewItem.FontWeight = FontWeights.Regular;
                    TreeViewItem treeItem = new TreeViewItem();
                    treeItem.Template = numberChildControlTemplate;
                    treeItem.Header = name + "_input";
                    treeItem.FontWeight = FontWeights.Regular;
                    childTreeViewItem.Items.Add(treeItem);
                }
                else
                    throw new System.Exception("Non support data type!!!");
            }

            // Flushes the last pending node, which the loop itself never appends.
            if (childTreeViewItem != null)
                this.treeView1.Items.Add(childTreeViewItem);

            // Removes nodes whose name already appears in the existing conditions, so a filter
            // that is already applied is not offered again.
            if (filterConditions != null)
                this.RemoveItems(filterConditions.Conditions);

            GlobalDefinitions.WPFTreeViewApplyTemplate(treeView1);
        }

        /// <summary>
        /// Get the selected Items
        /// </summary>
        /// <param name="updatedItems"></param>
        /// <param name="parentTreeViewItem">The parent node</param>
        private void GetUpdatedItemsHelper(ref Dictionary<GlobalDefinitions.ParentItem, GlobalDefinitions.ChildItem> updatedItems, TreeViewItem parentTreeViewItem)
        {
            // All checked text values of one parent go into a single ChildItem. valueType ends up
            // as whichever kind of input was read last.
            bool hasSelectedItem = false;
            GlobalDefinitions.ChildItem childItem = new GlobalDefinitions.ChildItem();
            int valueType = -1;

            // The Keyword child and the childless group headers contribute nothing, so those
            // parents are never added to the result.
            foreach (TreeViewItem child in parentTreeViewItem.Items)
            {
                //string type
                CheckBox checkBox = GlobalDefinitions.GetCheckBoxControl(child, "chk");
                if (checkBox != null)
                {
                    // A three-state null is treated as unchecked.
                    if (checkBox.IsChecked.HasValue == true)
                    {
                        if (checkBox.IsChecked.Value == true)
                        {
                            hasSelectedItem = true;
                            TextBlock textBlock = GlobalDefinitions.GetTextBlockControl(child, "txtBlk");
                            if (textBlock != null)
                            {
                                // Text leaves always have their count in Tag, so "Red (3)" with
                                // Tag "3" becomes "Red".
                                string count = child.Tag.ToString();
                                string text = textBlock.Text;
                                text = text.Replace(" (" + count + ")", "");
                                childItem.NameList.Add(text);
                                valueType = ApplicationSpace.Workspace.DataTypes.ShortNameToValueTypeDict["Text"];
                            }
                        }
                    }
                }
                else
                {
                    //number type
                    TextBox minTextBox = GlobalDefinitions.GetTextBoxControl(child, "min");
                    TextBox maxTextBox = GlobalDefinitions.GetTextBoxControl(child, "max");

                    //number
                    if ((minTextBox != null) && (maxTextBox != null))
                    {
                        // A range with both boxes empty is skipped. A range with only one box
                        // filled is still taken, and the empty side is handed to the converter.
                        if ((minTextBox.Text == "") && (maxTextBox.Text == ""))
                            continue;
                        hasSelectedItem = true;
                        childItem.Min = GlobalDefinitions.ConvertStringToNullableDouble(minTextBox.Text, System.Globalization.CultureInfo.CurrentCulture);
                        childItem.Max = GlobalDefinitions.ConvertStringToNullableDouble(maxTextBox.Text, System.Globalization.CultureInfo.CurrentCulture);
                        valueType = ApplicationSpace.Workspace.DataTypes.ShortNameToValueTypeDict["Number"];
                        // The break makes the first non-empty range under a parent the only one
                        // read.
                        break;
                    }

                    //date
                    TextBox startDateTextBox = GlobalDefinitions.GetTextBoxControl(child, "startDate");
                    TextBox endDateTextBox = GlobalDefinitions.GetTextBoxControl(child, "endDate");
                    if ((startDateTextBox != null) && (endDateTextBox != null))
                    {
                        if ((startDateTextBox.Text == "") && (endDateTextBox.Text == ""))
                            continue;
                        hasSelectedItem = true;

                        DateTime? startDateTime = GlobalDefinitions.ConvertStringToNullableDateTime(startDateTextBox.Text, System.Globalization.CultureInfo.CurrentCulture);
                        DateTime? endDateTime = GlobalDefinitions.ConvertStringToNullableDateTime(endDateTextBox.Text, System.Globalization.CultureInfo.CurrentCulture);
                        childItem.StartDate = startDateTime;
                        childItem.EndDate = endDateTime;
                        valueType = ApplicationSpace.Workspace.DataTypes.ShortNameToValueTypeDict["Date"];
                        break;
                    }
                }
            }

            if (hasSelectedItem == true)
            {
                GlobalDefinitions.ParentItem parentItem = new GlobalDefinitions.ParentItem();
                // Text parents have a bare header and a null Tag, so no stripping happens for
                // them. Date and number parents, such as "Price (5)" with Tag "5", become "Price".
                parentItem.Name = parentTreeViewItem.Header.ToString();
                parentItem.ValueType = valueType;
                if (parentTreeViewItem.Tag != null)
                {
                    string count = parentTreeViewItem.Tag.ToString();
                    if (count != string.Empty)
                    {
                        string nameWithCount = parentItem.Name;
                        nameWithCount = nameWithCount.Replace(" (" + count + ")", "");
                        parentItem.Name = nameWithCount;
                    }
                }

                updatedItems.Add(parentItem, childItem);
            }
        }

        public TextBox GetKeywordTextBoxControl()
        {
            // Returns null when there is no Keyword node, for example after a rebuild from a null
            // table.
            foreach (TreeViewItem item in treeView1.Items)
            {
                if ((item.Header.ToString() == "Keyword") && (item.Items.Count == 1))
                {
                    return GlobalDefinitions.GetTextBoxControl((TreeViewItem)(item.Items[0]), "Keyword");
                }
            }
            return null;
        }

        public Dictionary<GlobalDefinitions.ParentItem, GlobalDefinitions.ChildItem> GetUpdatedItems(bool typeGrouping)
        {
            Dictionary<GlobalDefinitions.ParentItem, GlobalDefinitions.ChildItem> updatedItems = new Dictionary<GlobalDefinitions.ParentItem, GlobalDefinitions.ChildItem>();

            // Only the top-level items are walked. Because group headers are siblings rather than
            // parents, every item node is reached directly at this level.
            foreach (TreeViewItem parentNode in treeView1.Items)
            {
                //the parent treeview item
                this.GetUpdatedItemsHelper(ref updatedItems, parentNode);
            }

            return updatedItems;
        }

        /// <summary>
        /// Matches condition names against top-level headers exactly, comparing header text
        /// without any " (count)" suffix. Matches are collected first and removed after, since removing while
        /// enumerating Items would throw.
        /// </summary>
        private void RemoveItems(Dictionary<GlobalDefinitions.ParentItem, GlobalDefinitions.ChildItem> condtions)
        {
            List<TreeViewItem> removedList = new List<TreeViewItem>();

            foreach (KeyValuePair<GlobalDefinitions.ParentItem, GlobalDefinitions.ChildItem> kvPair in condtions)
            {
                string name = kvPair.Key.Name;
                foreach (TreeViewItem item in treeView1.Items)
                {
                    string header = item.Header.ToString();
                    // Nodes without a count in Tag, such as text parents, group headers and
                    // Keyword, are compared by their raw header. A group header whose name matches
                    // a condition is removed as well.
                    if (item.Tag != null && item.Tag.ToString() != string.Empty)
                        header = header.Replace(" (" + item.Tag.ToString() + ")", "");
                    if (header == name)
                    {
                        removedList.Add(item);
                    }
                }
            }

            foreach (TreeViewItem item in removedList)
            {
                treeView1.Items.Remove(item);
            }
        }

        /// <summary>
        /// An empty Binding binds to the header object itself, so the TextBlock and its tooltip
        /// both show the header string.
        /// </summary>
        DataTemplate GetHeaderDataTemplate(bool hasSpyglass)
        {
            System.Windows.DataTemplate template = new System.Windows.DataTemplate();
            //Creator
            var factory = new System.Windows.FrameworkElementFactory(typeof(StackPanel));
            factory.SetValue(StackPanel.OrientationProperty, System.Windows.Controls.Orientation.Horizontal);

            var textFactory = new System.Windows.FrameworkElementFactory(typeof(TextBlock));
            textFactory.SetBinding(TextBlock.TextProperty, new System.Windows.Data.Binding());
            textFactory.SetValue(System.Windows.FrameworkElement.ToolTipProperty, new System.Windows.Data.Binding());
            factory.AppendChild(textFactory);

            if (hasSpyglass == true)
            {
                var factory1 = CreateSpyglassIcon();
                // The icon is left out when its image failed to load.
                if (factory1 != null)
                    factory.AppendChild(factory1);
            }

            template.VisualTree = factory;

            return template;
        }

        public ControlTemplate GetKeywordControlTemplate()
        {
            System.Windows.Controls.ControlTemplate template = new System.Windows.Controls.ControlTemplate();
            //Creator
            var factory = new System.Windows.FrameworkElementFactory(typeof(StackPanel));
            factory.SetValue(StackPanel.OrientationProperty, System.Windows.Controls.Orientation.Horizontal);

            System.Windows.FrameworkElementFactory textBox = new System.Windows.FrameworkElementFactory(typeof(TextBox));

            // Setting the factory Name registers the text box in the template's namescope, which
            // is what name-based lookups of "Keyword" rely on.
            textBox.Name = "Keyword";
            textBox.SetValue(System.Windows.FrameworkElement.NameProperty, "Keyword");
            textBox.SetValue(System.Windows.FrameworkElement.HeightProperty, (double)20.0);
            textBox.SetValue(System.Windows.FrameworkElement.WidthProperty, (double)150.0);
            factory.AppendChild(textBox);

            var factory1 = CreateSpyglassIcon();
            if (factory1 != null)
                factory.AppendChild(factory1);
            template.VisualTree = factory;

            return template;
        }

        /// <summary>
        /// The display text is fixed inside the template, so a separate template is needed for each
        /// value. The check box Tag is bound to the item's own data.
        /// </summary>
        public ControlTemplate GetTextChildControlTemplate(string text)
        {
            System.Windows.Controls.ControlTemplate template = new System.Windows.Controls.ControlTemplate();
            //Creator
            var factory = new System.Windows.FrameworkElementFactory(typeof(StackPanel));
            factory.SetValue(StackPanel.OrientationProperty, System.Windows.Controls.Orientation.Horizontal);

            System.Windows.FrameworkElementFactory checkBox = new System.Windows.FrameworkElementFactory(typeof(CheckBox));
            // The names "chk" and "txtBlk" are what GetUpdatedItemsHelper searches for. Renaming
            // them silently drops the text selections.
            checkBox.Name = "chk";
            checkBox.SetValue(System.Windows.FrameworkElement.NameProperty, "chk");
            checkBox.SetValue(System.Windows.FrameworkElement.TagProperty, new System.Windows.Data.Binding());
            checkBox.SetValue(System.Windows.FrameworkElement.MarginProperty, new System.Windows.Thickness(2));
            factory.AppendChild(checkBox);

            System.Windows.FrameworkElementFactory textBlock = new System.Windows.FrameworkElementFactory(typeof(TextBlock));
            textBlock.Name = "txtBlk";
            textBlock.SetValue(System.Windows.FrameworkElement.NameProperty, "txtBlk");
            textBlock.SetValue(TextBlock.TextProperty, text);
            textBlock.SetValue(System.Windows.FrameworkElement.ToolTipProperty, new System.Windows.Data.Binding());
            factory.AppendChild(textBlock);
            template.VisualTree = factory;

            return template;
        }

        public ControlTemplate GetDateChildControlTemplate()
        {
            System.Windows.Controls.ControlTemplate template = new System.Windows.Controls.ControlTemplate();
            //Creator
            var factory = new System.Windows.FrameworkElementFactory(typeof(StackPanel));
            factory.SetValue(StackPanel.OrientationProperty, System.Windows.Controls.Orientation.Horizontal);

            var grid = new System.Windows.FrameworkElementFactory(typeof(Grid));

            var columnDefinition1 = new System.Windows.FrameworkElementFactory(typeof(ColumnDefinition));
            columnDefinition1.SetValue(Grid.ColumnProperty, 60 + 20);
            grid.AppendChild(columnDefinition1);

            var columnDefinition2 = new System.Windows.FrameworkElementFactory(typeof(ColumnDefinition));
            columnDefinition2.SetValue(Grid.ColumnProperty, 30);
            grid.AppendChild(columnDefinition2);

            var columnDefinition3 = new System.Windows.FrameworkElementFactory(typeof(ColumnDefinition));
            columnDefinition3.SetValue(Grid.ColumnProperty, 60 + 20);
            grid.AppendChild(columnDefinition3);

            factory.AppendChild(grid);

            System.Windows.FrameworkElementFactory startDatetextBox = new System.Windows.FrameworkElementFactory(typeof(TextBox));
            // "startDate" and "endDate" are the names the read-back looks up. A child that has
            // both is read as a date range.
            startDatetextBox.Name = "startDate";
            startDatetextBox.SetValue(System.Windows.FrameworkElement.NameProperty, "startDate");
            startDatetextBox.SetValue(System.Windows.FrameworkElement.HeightProperty, (double)20.0);
            startDatetextBox.SetValue(System.Windows.FrameworkElement.WidthProperty, (double)70.0);
            factory.AppendChild(startDatetextBox);

            System.Windows.FrameworkElementFactory from = new System.Windows.FrameworkElementFactory(typeof(Label));
            from.SetValue(ContentControl.ContentProperty, "to");
            factory.AppendChild(from);

            System.Windows.FrameworkElementFactory endDatetextBox = new System.Windows.FrameworkElementFactory(typeof(TextBox));
            endDatetextBox.Name = "endDate";
            endDatetextBox.SetValue(System.Windows.FrameworkElement.NameProperty, "endDate");
            endDatetextBox.SetValue(System.Windows.FrameworkElement.HeightProperty, (double)20.0);
            endDatetextBox.SetValue(System.Windows.FrameworkElement.WidthProperty, (double)70.0);
            factory.AppendChild(endDatetextBox);

            var factory1 = CreateSpyglassIcon();
            if (factory1 != null)
                factory.AppendChild(factory1);

            template.VisualTree = factory;
            return template;
        }

        public ControlTemplate GetNumberChildControlTemplate()
        {
            System.Windows.Controls.ControlTemplate template = new System.Windows.Controls.ControlTemplate();
            //Creator
            var factory = new System.Windows.FrameworkElementFactory(typeof(StackPanel));
            factory.SetValue(StackPanel.OrientationProperty, System.Windows.Controls.Orientation.Horizontal);

            var grid = new System.Windows.FrameworkElementFactory(typeof(Grid));

            var columnDefinition1 = new System.Windows.FrameworkElementFactory(typeof(ColumnDefinition));
            columnDefinition1.SetValue(Grid.ColumnProperty, 50 + 10);
            grid.AppendChild(columnDefinition1);

            var columnDefinition2 = new System.Windows.FrameworkElementFactory(typeof(ColumnDefinition));
            columnDefinition2.SetValue(Grid.ColumnProperty, 30);
            grid.AppendChild(columnDefinition2);

            var columnDefinition3 = new System.Windows.FrameworkElementFactory(typeof(ColumnDefinition));
            columnDefinition3.SetValue(Grid.ColumnProperty, 50 + 10);
            grid.AppendChild(columnDefinition3);

            factory.AppendChild(grid);

            System.Windows.FrameworkElementFactory minTextBox = new System.Windows.FrameworkElementFactory(typeof(TextBox));
            // "min" and "max" are checked before the date names in GetUpdatedItemsHelper, so these
            // names must stay unique to the number template.
            minTextBox.Name = "min";
            minTextBox.SetValue(System.Windows.FrameworkElement.NameProperty, "min");
            minTextBox.SetValue(System.Windows.FrameworkElement.HeightProperty, (double)20.0);
            minTextBox.SetValue(System.Windows.FrameworkElement.WidthProperty, (double)50.0);
            factory.AppendChild(minTextBox);

            System.Windows.FrameworkElementFactory toLabel = new System.Windows.FrameworkElementFactory(typeof(Label));
            toLabel.SetValue(ContentControl.ContentProperty, "to");
            factory.AppendChild(toLabel);

            System.Windows.FrameworkElementFactory maxTextBox = new System.Windows.FrameworkElementFactory(typeof(TextBox));
            maxTextBox.Name = "max";
            maxTextBox.SetValue(System.Windows.FrameworkElement.NameProperty, "max");
            maxTextBox.SetValue(System.Windows.FrameworkElement.HeightProperty, (double)20.0);
            maxTextBox.SetValue(System.Windows.FrameworkElement.WidthProperty, (double)50.0);
            factory.AppendChild(maxTextBox);

            var factory1 = CreateSpyglassIcon();
            if (factory1 != null)
                factory.AppendChild(factory1);

            template.VisualTree = factory;
            return template;
        }

        private System.Windows.FrameworkElementFactory CreateSpyglassIcon()
        {
            try
            {
                System.Windows.FrameworkElementFactory image = new System.Windows.FrameworkElementFactory(typeof(System.Windows.Controls.Image));
                // Loads the icon from the EvroRix assembly's resources through a pack URI. Any
                // exception while building the icon returns null, and every caller then omits the
                // icon.
                BitmapImage logo = new BitmapImage(new Uri("pack://application:,,,/EvroRix;Component/Resources/Search.ico"));
                image.SetValue(Image.SourceProperty, logo);
                image.SetValue(System.Windows.FrameworkElement.WidthProperty, (double)16.0);
                image.SetValue(System.Windows.FrameworkElement.HeightProperty, (double)16.0);
                image.SetValue(System.Windows.FrameworkElement.MarginProperty, new System.Windows.Thickness(0, 0, 5, 0));
                // Passing true registers the handlers for handled events too, so a click still
                // triggers the search even if another element has already marked it as handled.
                image.AddHandler(Image.MouseLeftButtonUpEvent, new MouseButtonEventHandler(spyGlassIcon_MouseLeftButtonUp), true);
                image.AddHandler(Image.MouseEnterEvent, new MouseEventHandler(spyGlassIcon_MouseEnter), true);
                image.AddHandler(Image.MouseLeaveEvent, new MouseEventHandler(spyGlassIcon_MouseLeave), true);
                return image;
            }
            catch (Exception)
            {
                return null;
            }
        }

        public void spyGlassIcon_MouseLeftButtonUp(object sender, MouseButtonEventArgs e)
        {
            // Clicking any spyglass in the tree runs the same shared search. The handler does not
            // read the tree itself.
            ApplicationSpace.SearchUserControl.DoSearch();
        }

        public void spyGlassIcon_MouseEnter(object sender, MouseEventArgs e)
        {
            // OverrideCursor applies to the whole application, so the leave handler must reset it.
            Mouse.OverrideCursor = System.Windows.Input.Cursors.Hand;
        }

        public void spyGlassIcon_MouseLeave(object sender, MouseEventArgs e)
        {
            // Null restores normal per-element cursor resolution.
            Mouse.OverrideCursor = null;
        }
    }
}
