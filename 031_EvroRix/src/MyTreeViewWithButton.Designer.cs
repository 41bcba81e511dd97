namespace EvroRix {
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Windows.Forms;

    public partial class MyTreeViewWithButton : System.Windows.Controls.UserControl {

        private MyDataStruct m_ds = new MyDataStruct();
        private Hashtable m_selectedCategory = new Hashtable();
        private string m_categoryString = "";
        private bool m_fromNormalize = false;
        private List<string> m_filteredCategory = new List<string>();
        private Hashtable m_filteredCategoryMap = new Hashtable();

        /// <summary>
        /// Indicate if the status is from normalization
        /// </summary>
        public bool FromNormalize {
            get {
                return m_fromNormalize;
            }

            set {
                m_fromNormalize = value;
            }
        }

        /// <summary>
        /// Set/Get the properties needed for this control
        /// </summary>
        public MyDataStruct DataSource {
            get {
                return m_ds;
            }

            set {
                m_ds = value;
                UpdateContext();
            }
        }

        /// <summary>
        /// Get content of the category
        /// </summary>
        public string CategoryString {
            get {
                return m_categoryString;
            }
        }

        // Custom events
        public event EventHandler MyWpfButtonClick;
        public event EventHandler MyWpfAddMoreButtonClick;

        /// <summary>
        /// Constructor
        /// </summary>
        public MyTreeViewWithButton() {
            InitializeComponent();
            SetDefaultValues();
        }

        /// <summary>
        /// Set control with default attributes
        /// </summary>
        public void SetDefaultValues() {
            if (ApplicationSpace.IsLicensed) {
                IsEnabled = true;
            } else {
                IsEnabled = false;
            }
        }

        /// <summary>
        /// Get TreeView
        /// </summary>
        /// <returns>TreeView reference</returns>
        public System.Windows.Controls.TreeView GetTreeView() {
            return this.treeView1;
        }

        /// <summary>
        /// Update context
        /// </summary>
        private void UpdateContext() {
            UpdateTreeView();
            UpdateTextProperty();
        }

        /// <summary>
        /// Update TreeView
        /// </summary>
        private void UpdateTreeView() {
            GlobalDefinitions.FilterConditions ft = m_ds.FilterConditions;

            if (null != ft) {
                if (ft.SelectedCategory != string.Empty) {
                    return;
                }

                ClearItems();
                AddItems(ft);
            }
        }

        /// <summary>
        /// Update text property
        /// </summary>
        private void UpdateTextProperty() {
            GlobalDefinitions.FilterConditions ft = m_ds.FilterConditions;

            if (null == ft || ft.SelectedCategory == string.Empty) {
                return;
            }

            System.Data.DataTable dt = (System.Data.DataTable)m_ds.DataSource;

            if (null == dt) {
                return;
            }

            // Get filtered Category
            FillCategorySet(dt);

            // Generate text property window
            if (GenerateTextPropertyForm(ft)) {
                ft.SelectedCategory = "";
                // Search
                ApplicationSpace.SearchUserControl.DoSearch();
            }
        }

        private void FillCategorySet(System.Data.DataTable sourceDataTable) {
            if (sourceDataTable != null) {
                m_filteredCategory.Clear();
                m_filteredCategoryMap.Clear();
                for (int i = 0; i < sourceDataTable.Rows.Count; i++) {
                    string valueString = sourceDataTable.Rows[i]["Value"].ToString();
                    string itemCountString = sourceDataTable.Rows[i]["ItemCount"].ToString();
                    string concat = valueString + " (" + itemCountString + ")";
                    m_filteredCategory.Add(concat);
                    m_filteredCategoryMap.Add(concat, valueString);
                }
            }
        }

        /// <summary>
        /// Show the text property form for the selected category and apply the checked values
        /// </summary>
        /// <param name="filterConditions">Search condition</param>
        /// <returns>Result of AddMoreForm</returns>
        private bool GenerateTextPropertyForm(GlobalDefinitions.FilterConditions filterConditions) {
            ApplicationSpace.AddTextPropertyForm.kryptonCheckedListAddMore.Items.Clear();
            ApplicationSpace.AddTextPropertyForm.kryptonCheckedListAddMore.Items.AddRange(m_filteredCategory.ToArray());

            // check previous filters
            if (GetTextItemList(filterConditions.SelectedCategory)?.Count > 0) {
                foreach (DictionaryEntry entry in m_filteredCategoryMap) {
                    if (filterConditions.CategoryValues.Contains("''" + entry.Value.ToString() + "''")) {
                        string checkedString = entry.Key.ToString();
                        int index = ApplicationSpace.AddTextPropertyForm.kryptonCheckedListAddMore.Items.IndexOf(checkedString);
                        ApplicationSpace.AddTextPropertyForm.kryptonCheckedListAddMore.SetItemChecked(index, true);
                    }
                }
            }

            // show form
            if (DialogResult.OK == ApplicationSpace.AddTextPropertyForm.ShowDialog()) {
                GlobalDefinitions.ParentItem parentItem = new GlobalDefinitions.ParentItem();
                parentItem.Name = filterConditions.SelectedCategory;
                parentItem.ValueType = ApplicationSpace.Workspace.DataTypes.ShortNameToValueTypeDict["Text"];

                GlobalDefinitions.ChildItem childItem = new GlobalDefinitions.ChildItem();

                if (filterConditions.Conditions.ContainsKey(parentItem)) {
                    childItem = filterConditions.Conditions[parentItem];
                }

                List<string> tempStringList = new List<string>();

                foreach (Object checkedObject in ApplicationSpace.AddTextPropertyForm.kryptonCheckedListAddMore.CheckedItems) {
                    string itemString = checkedObject.ToString();
                    string itemStringValue = m_filteredCategoryMap[itemString].ToString();
                    tempStringList.Add(itemStringValue);
                }
                if (childItem != null) {
                    childItem.NameList.Clear();
                    childItem.NameList = tempStringList;
                    filterConditions.Conditions.Remove(parentItem);
                    filterConditions.Conditions.Add(parentItem, childItem);
                }

                InsertItems(filterConditions.SelectedCategory, tempStringList);

                return true;
            } else {
                return false;
            }
        }

        /// <summary>
        /// Add items to tree view with the given formalized search conditions
        /// </summary>
        /// <param name="filterConditions">Search condition</param>
        public void AddItems(GlobalDefinitions.FilterConditions filterConditions) {
            System.Windows.DataTemplate headerTemplate1 = GetFilterHeaderDataTemplate(false);
            System.Windows.DataTemplate headerTemplate2 = GetFilterHeaderDataTemplate(true);

            List<string> SearchStringList = filterConditions.SearchStringList;
            if (SearchStringList.Count > 0) {
                // create a parent node (m_category:Keyword)
                var parent_0 = new System.Windows.Controls.TreeViewItem();
                parent_0.HeaderTemplate = headerTemplate1;
                parent_0.Header = "Keyword";

                foreach (string category in SearchStringList) {
                    // create child nodes (m_category:Keyword->category_n)
                    var child = new System.Windows.Controls.TreeViewItem();
                    child.Template = GetFilterTextChildControlTemplate(category);
                    child.Header = category;
                    parent_0.Items.Add(child);
                }
                parent_0.IsExpanded = true;
                treeView1.Items.Add(parent_0);
            }

            foreach (KeyValuePair<GlobalDefinitions.ParentItem, GlobalDefinitions.ChildItem> item in filterConditions.Conditions) {
                int valueType = item.Key.ValueType;
                string category = item.Key.Name;
                GlobalDefinitions.IntrinsicTypeEnum intrinsicType = ApplicationSpace.Workspace.DataTypes.ValueTypeToIntrinsicTypeDict[valueType];

                // create a parent node (m_category:EquipmentID)
                var parent = new System.Windows.Controls.TreeViewItem();

                if (intrinsicType == GlobalDefinitions.IntrinsicTypeEnum.String) {
                    parent.HeaderTemplate = headerTemplate2;
                } else {
                    parent.HeaderTemplate = headerTemplate1;
                }

                parent.Header = category;

                if (intrinsicType == GlobalDefinitions.IntrinsicTypeEnum.String) {
                    foreach (string checkedName in item.Value.NameList) {
                        // create child nodes (m_category:EquipmentID->equipment_number)
                        var child = new System.Windows.Controls.TreeViewItem();
                        child.Template = GetFilterTextChildControlTemplate(checkedName);
                        child.Header = checkedName;
                        parent.Items.Add(child);

                        if (m_selectedCategory.ContainsKey(category)) {
                            List<string> itemList = (List<string>)(m_selectedCategory[category]);
                            if (!itemList.Contains(checkedName)) {
                                itemList.Add(checkedName);
                            }
                        } else {
                            List<string> itemList = new List<string>();
                            itemList.Add(checkedName);
                            m_selectedCategory.Add(category, itemList);
                        }
                    }
                } else if (intrinsicType == GlobalDefinitions.IntrinsicTypeEnum.Date) {
                    // Create child nodes (m_category:TxnDate->date)
                    var child = new System.Windows.Controls.TreeViewItem();
                    child.Template = GetFilterDateChildControlTemplate(
                        GlobalDefinitions.ConvertNullableDateTimeToString(item.Value.StartDate, System.Globalization.CultureInfo.CurrentCulture),
                        GlobalDefinitions.ConvertNullableDateTimeToString(item.Value.EndDate, System.Globalization.CultureInfo.CurrentCulture));
                    child.Header = category + "_input";
                    parent.Items.Add(child);
                } else if (intrinsicType == GlobalDefinitions.IntrinsicTypeEnum.Double || intrinsicType == GlobalDefinitions.IntrinsicTypeEnum.Long) {
                    // Create child nodes (m_category:Amount->min/max)
                    var child = new System.Windows.Controls.TreeViewItem();
                    child.Template = GetFilterNumberChildControlTemplate(
                        GlobalDefinitions.ConvertNullableDoubleToString(item.Value.Min,
                            "R", // make sure using "R" for full double precision to avoid losing side
                            System.Globalization.CultureInfo.CurrentCulture),
                        GlobalDefinitions.ConvertNullableDoubleToString(item.Value.Max,
                            "R", // make sure using "R" for full double precision to avoid losing side
                            System.Globalization.CultureInfo.CurrentCulture));
                    child.Header = category + "_input";
                    parent.Items.Add(child);
                } else {
                    throw new Exception("Non support data type!!!");
                }
                parent.IsExpanded = true;

                // Add new node to tree view
                treeView1.Items.Add(parent);
                GlobalDefinitions.WPFTreeViewApplyTemplate(this.treeView1);
            }
        }

        public void InsertItems(string parent, List<string> childItems) {
            System.Windows.Controls.TreeViewItem parentNode = null;

            foreach (System.Windows.Controls.TreeViewItem pn in treeView1.Items) {
                if (pn.Header.ToString() == parent) {
                    parentNode = pn;
                    parentNode.Items.Clear();

                    if (m_selectedCategory.ContainsKey(parentNode.Header.ToString())) {
                        ((List<string>)m_selectedCategory[parentNode.Header.ToString()]).Clear();
                    }

                    foreach (string item in childItems) {
                        //create child nodes
                        var child = new System.Windows.Controls.TreeViewItem();
                        child.Template = GetFilterTextChildControlTemplate(item);
                        child.Header = item;
                        parentNode.Items.Add(child);

                        if (m_selectedCategory.ContainsKey(parentNode.Header.ToString())) {
                            List<string> itemList = (List<string>)(m_selectedCategory[parentNode.Header.ToString()]);
                            if (!itemList.Contains(item)) {
                                itemList.Add(item);
                            }
                        }
                    }
                    treeView1.Items.Remove(pn);
                    treeView1.Items.Add(parentNode);
                    GlobalDefinitions.WPFTreeViewApplyTemplate(this.treeView1);
                    return;
                }
            }
        }

        /// <summary>
        /// Get the selected text items of the category
        /// </summary>
        /// <param name="category">Browse categroy</param>
        /// <returns>Selected items of the category</returns>
        public List<string> GetTextItemList(string category) {
            List<string> itemList = (List<string>)m_selectedCategory[category];
            return itemList;
        }

        public void UpdateFilterCondition(Dictionary<GlobalDefinitions.ParentItem, GlobalDefinitions.ChildItem> filterConditions) {
            Dictionary<GlobalDefinitions.ParentItem, GlobalDefinitions.ChildItem> itemList = GetAllItems();
            List<GlobalDefinitions.ParentItem> toBeRemvoeItemList = new List<GlobalDefinitions.ParentItem>();

            // Update user's selected items & remvoe abnormalized category
            foreach (KeyValuePair<GlobalDefinitions.ParentItem, GlobalDefinitions.ChildItem> item in filterConditions) {
                if (!itemList.ContainsKey(item.Key)) {
                    toBeRemvoeItemList.Add(item.Key);
                } else {
                    List<string> toBeRemvoeItems = new List<string>();
                    List<string> sourceItems = item.Value.NameList;
                    foreach (string checkedName in sourceItems) {
                        if (!itemList[item.Key].NameList.Contains(checkedName)) {
                            toBeRemvoeItems.Add(checkedName);
                        }
                    }
                    foreach (string removedName in toBeRemvoeItems) {
                        sourceItems.Remove(removedName);
                    }
                }
            }

            foreach (GlobalDefinitions.ParentItem item in toBeRemvoeItemList) {
                filterConditions.Remove(item);
            }

            // update Min/Max of the number data type
            foreach (System.Windows.Controls.TreeViewItem item in treeView1.Items) {
                string itemName = item.Header.ToString();
                foreach (System.Windows.Controls.TreeViewItem child in item.Items) {
                    System.Windows.Controls.TextBox minTB = GlobalDefinitions.GetTextBoxControl(child, "min");
                    System.Windows.Controls.TextBox maxTB = GlobalDefinitions.GetTextBoxControl(child, "max");
                    System.Windows.Controls.TextBox startDateTB = GlobalDefinitions.GetTextBoxControl(child, "startDate");
                    System.Windows.Controls.TextBox endDateTB = GlobalDefinitions.GetTextBoxControl(child, "endDate");

                    if (minTB != null && maxTB != null) {
                        foreach (KeyValuePair<GlobalDefinitions.ParentItem, GlobalDefinitions.ChildItem> item0 in filterConditions) {
                            if (item0.Key.Name == itemName) {
                                if (m_fromNormalize) {
                                    minTB.Text = GlobalDefinitions.ConvertNullableDoubleToString(item0.Value.Min, "R", System.Globalization.CultureInfo.CurrentCulture);
                                    maxTB.Text = GlobalDefinitions.ConvertNullableDoubleToString(item0.Value.Max, "R", System.Globalization.CultureInfo.CurrentCulture);
                                } else {
                                    item0.Value.Min = GlobalDefinitions.ConvertStringToNullableDouble(minTB.Text, System.Globalization.CultureInfo.CurrentCulture);
                                    item0.Value.Max = GlobalDefinitions.ConvertStringToNullableDouble(maxTB.Text, System.Globalization.CultureInfo.CurrentCulture);
                                }
                            }
                        }
                        break;
                    }
                    if (startDateTB != null && endDateTB != null) {
                        foreach (KeyValuePair<GlobalDefinitions.ParentItem, GlobalDefinitions.ChildItem> item0 in filterConditions) {
                            if (item0.Key.Name == itemName) {
                                item0.Value.StartDate = GlobalDefinitions.ConvertStringToNullableDateTime(startDateTB.Text, System.Globalization.CultureInfo.CurrentCulture);
                                item0.Value.EndDate = GlobalDefinitions.ConvertStringToNullableDateTime(endDateTB.Text, System.Globalization.CultureInfo.CurrentCulture);
                            }
                        }
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Get all items in tree view
        /// </summary>
        /// <returns>List of all items</returns>
        public Dictionary<GlobalDefinitions.ParentItem, GlobalDefinitions.ChildItem> GetAllItems() {
            Dictionary<GlobalDefinitions.ParentItem, GlobalDefinitions.ChildItem> itemCountDictionary = new Dictionary<GlobalDefinitions.ParentItem, GlobalDefinitions.ChildItem>();

            foreach (System.Windows.Controls.TreeViewItem item in treeView1.Items) {
                // Get category
                // Get names (multi-check)
                GlobalDefinitions.ChildItem childItem = new GlobalDefinitions.ChildItem();
                int valueType = -1;

                foreach (System.Windows.Controls.TreeViewItem child in item.Items) {
                    System.Windows.UIElement btn = GlobalDefinitions.GetChildControl(child, "remove");

                    if (btn != null) {
                        System.Windows.Controls.TextBox minTB = GlobalDefinitions.GetTextBoxControl(child, "min");
                        System.Windows.Controls.TextBox maxTB = GlobalDefinitions.GetTextBoxControl(child, "max");
                        System.Windows.Controls.TextBox startDateTB = GlobalDefinitions.GetTextBoxControl(child, "startDate");
                        System.Windows.Controls.TextBox endDateTB = GlobalDefinitions.GetTextBoxControl(child, "endDate");

                        if (minTB != null && maxTB != null) {
                            childItem.Min = GlobalDefinitions.ConvertStringToNullableDouble(minTB.Text, System.Globalization.CultureInfo.CurrentCulture);
                            childItem.Max = GlobalDefinitions.ConvertStringToNullableDouble(maxTB.Text, System.Globalization.CultureInfo.CurrentCulture);
                            valueType = ApplicationSpace.Workspace.DataTypes.ShortNameToValueTypeDict["Number"];
                            break;
                        } else if (startDateTB != null && endDateTB != null) {
                            childItem.StartDate = GlobalDefinitions.ConvertStringToNullableDateTime(startDateTB.Text, System.Globalization.CultureInfo.CurrentCulture);
                            childItem.EndDate = GlobalDefinitions.ConvertStringToNullableDateTime(endDateTB.Text, System.Globalization.CultureInfo.CurrentCulture);
                            valueType = ApplicationSpace.Workspace.DataTypes.ShortNameToValueTypeDict["Date"];
                            break;
                        } else {
                            System.Windows.Controls.TextBlock textBlock = GlobalDefinitions.GetTextBlockControl(child, "txtBlk");
                            if (null != textBlock) {
                                childItem.NameList.Add(textBlock.Text);
                                valueType = ApplicationSpace.Workspace.DataTypes.ShortNameToValueTypeDict["Text"];
                            }
                        }
                    }
                }

                GlobalDefinitions.ParentItem parentItem = new GlobalDefinitions.ParentItem();
                parentItem.Name = item.Header.ToString();
                parentItem.ValueType = valueType;
                itemCountDictionary.Add(parentItem, childItem);
            }

            return itemCountDictionary;
        }

        /// <summary>
        /// Clear items in the window
        /// </summary>
        public void ClearItems() {
            treeView1.Items.Clear();
        }

        /// <summary>
        /// Handle the button click event in tree view button
        /// </summary>
        /// <param name="sender">Event sender</param>
        /// <param name="e">Event parameter</param>
        public void button_MouseLeftButtonDown(object sender, System.Windows.Input.MouseEventArgs e) {
            System.Windows.Controls.Button btn = sender as System.Windows.Controls.Button;

            if (null == sender) {
                return;
            }

            RemoveClickedItems(treeView1, btn);

            // Re-raise event as MyWpfButtonClick so it can be handled outside the control
            MyWpfButtonClick?.Invoke(sender, e);
        }

        /// <summary>
        /// Handle the button click event in tree view button
        /// </summary>
        /// <param name="sender">Event sender</param>
        /// <param name="e">Event parameter</param>
        public void buttonAddMore_MouseLeftButtonDown(object sender, System.Windows.Input.MouseEventArgs e) {
            if (e.Source is System.Windows.Controls.Button btn) {
                m_categoryString = GetSelectedCategory(treeView1, btn);

                // Re-raise event as MyWpfAddMoreButtonClick so it can be handled outside the control
                MyWpfAddMoreButtonClick?.Invoke(sender, e);
            }
        }

        /// <summary>
        /// Remove clicked items in the TreeView
        /// </summary>
        /// <param name="treeView">TreeView</param>
        /// <param name="clickedButton">Clicked button</param>
        private void RemoveClickedItems(System.Windows.Controls.TreeView treeView, System.Windows.Controls.Button clickedButton) {
            System.Windows.Controls.TreeViewItem clickedItem = null;
            System.Windows.Controls.TreeViewItem clickedChildItem = null;
            int valueType = -1;

            // Parent
            foreach (System.Windows.Controls.TreeViewItem parent in treeView.Items) {
                System.Windows.UIElement btn = GlobalDefinitions.GetChildControl(parent, "remove");
                if (btn != null) {
                    // Multi-chcek items
                    if ((System.Windows.Controls.Button)btn == clickedButton) {
                        clickedItem = parent;
                    }
                }

                // Multi-chcek items
                if (clickedItem != null) {
                    foreach (System.Windows.Controls.TreeViewItem child in parent.Items) {
                        if (clickedItem != null) {
                            System.Windows.Controls.TextBox minTB = GlobalDefinitions.GetTextBoxControl(child, "min");
                            if (minTB != null) {
                                valueType = ApplicationSpace.Workspace.DataTypes.ShortNameToValueTypeDict["Number"];
                            } else {
                                valueType = ApplicationSpace.Workspace.DataTypes.ShortNameToValueTypeDict["Text"];
                            }
                        }
                    }
                    break;
                }

                foreach (System.Windows.Controls.TreeViewItem child in parent.Items) {
                    System.Windows.UIElement btn2 = GlobalDefinitions.GetChildControl(child, "remove");
                    if (btn2 != null) {
                        if ((System.Windows.Controls.Button)btn2 == clickedButton) {
                            clickedItem = parent;
                            clickedChildItem = child;
                            System.Windows.Controls.TextBox minTB = GlobalDefinitions.GetTextBoxControl(child, "min");
                            if (minTB != null) {
                                valueType = ApplicationSpace.Workspace.DataTypes.ShortNameToValueTypeDict["Number"];
                                break;
                            } else {
                                valueType = ApplicationSpace.Workspace.DataTypes.ShortNameToValueTypeDict["Text"];
                                break;
                            }
                        }
                    }
                }

                if (clickedChildItem != null) {
                    break;
                }
            }

            if (clickedItem == null) {
                return;
            }

            GlobalDefinitions.ParentItem parentItem = new GlobalDefinitions.ParentItem();
            parentItem.Name = clickedItem.Header.ToString();
            parentItem.ValueType = valueType;

            // Remove child item
            if (clickedChildItem != null && clickedItem.Items.Count > 1) {
                if (parentItem.Name == "Keyword") {
                    //remove search text
                    ApplicationSpace.Workspace.TreeViewFilterConditions.SearchStringList.Remove(clickedChildItem.Header.ToString());
                }

                clickedItem.Items.Remove(clickedChildItem);

                if (m_selectedCategory.ContainsKey(clickedItem.Header.ToString())) {
                    ((List<string>)m_selectedCategory[clickedItem.Header.ToString()]).Remove(clickedChildItem.Header.ToString());
                }
            } else // Remove the whole parent item
                {
                if (parentItem.Name == "Keyword") {
                    //remove search text
                    ApplicationSpace.Workspace.TreeViewFilterConditions.SearchStringList.Clear();
                }
                treeView.Items.Remove(clickedItem);

                if (m_selectedCategory.ContainsKey(clickedItem.Header.ToString())) {
                    ((List<string>)m_selectedCategory[clickedItem.Header.ToString()]).Clear();
                }
            }
        }

        /// <summary>
        /// Get the selected category of the clicked addMore button
        /// </summary>
        /// <param name="treeView">TreeView</param>
        /// <param name="clickedButton">Clicked button</param>
        /// <returns>Clicked category</returns>
        private string GetSelectedCategory(System.Windows.Controls.TreeView treeView, System.Windows.Controls.Button clickedButton) {
            // Get first item - HeaderBrowse
            foreach (System.Windows.Controls.TreeViewItem parent in treeView.Items) {
                string itemName = parent.Header.ToString();

                System.Windows.UIElement btn = GlobalDefinitions.GetChildControl(parent, "addMore");
                if (null != btn) {
                    if ((System.Windows.Controls.Button)btn == clickedButton) {
                        return itemName;
                    }
                }
            }

            return "";
        }

        /// <summary>
        /// Create a data template for filter items
        /// </summary>
        /// <param name="addMoreButton">True to add the "Add More" button as well, otherwise false</param>
        /// <returns>Created data template</returns>
        private System.Windows.DataTemplate GetFilterHeaderDataTemplate(bool addMoreButton) {
            System.Windows.DataTemplate template = new System.Windows.DataTemplate();
            System.Windows.FrameworkElementFactory stackPanelFactory = new System.Windows.FrameworkElementFactory(typeof(System.Windows.Controls.StackPanel));
            stackPanelFactory.SetValue(System.Windows.Controls.StackPanel.OrientationProperty, System.Windows.Controls.Orientation.Horizontal);

            //remove button
            System.Windows.FrameworkElementFactory removeBtnFactory = new System.Windows.FrameworkElementFactory(typeof(System.Windows.Controls.Button));
            removeBtnFactory.Name = "remove";
            removeBtnFactory.SetValue(System.Windows.Controls.Button.NameProperty, "remove");
            removeBtnFactory.SetValue(System.Windows.Controls.Button.ContentProperty, "x");
            removeBtnFactory.SetValue(System.Windows.Controls.Button.FontSizeProperty, 10.0);
            removeBtnFactory.SetValue(System.Windows.Controls.Button.TagProperty, new System.Windows.Data.Binding());
            removeBtnFactory.SetValue(System.Windows.Controls.Button.WidthProperty, 18.0);
            removeBtnFactory.SetValue(System.Windows.Controls.Button.HeightProperty, 12.0);
            removeBtnFactory.SetValue(System.Windows.Controls.Button.PaddingProperty, new System.Windows.Thickness(-1.0));
            removeBtnFactory.SetValue(System.Windows.Controls.Button.MarginProperty, new System.Windows.Thickness(2));
            removeBtnFactory.AddHandler(System.Windows.Controls.Button.MouseLeftButtonDownEvent, new System.Windows.Input.MouseButtonEventHandler(button_MouseLeftButtonDown), true);
            stackPanelFactory.AppendChild(removeBtnFactory);

            if (addMoreButton) {
                //add-more button
                System.Windows.FrameworkElementFactory addMoreBtnFactory = new System.Windows.FrameworkElementFactory(typeof(System.Windows.Controls.Button));
                addMoreBtnFactory.Name = "addMore";
                addMoreBtnFactory.SetValue(System.Windows.Controls.Button.NameProperty, "addMore");
                addMoreBtnFactory.SetValue(System.Windows.Controls.Button.ContentProperty, "+");
                addMoreBtnFactory.SetValue(System.Windows.Controls.Button.FontSizeProperty, 10.0);
                addMoreBtnFactory.SetValue(System.Windows.Controls.Button.TagProperty, new System.Windows.Data.Binding());
                addMoreBtnFactory.SetValue(System.Windows.Controls.Button.WidthProperty, 18.0);
                addMoreBtnFactory.SetValue(System.Windows.Controls.Button.HeightProperty, 12.0);
                addMoreBtnFactory.SetValue(System.Windows.Controls.Button.PaddingProperty, new System.Windows.Thickness(-1.0));
                addMoreBtnFactory.SetValue(System.Windows.Controls.Button.MarginProperty, new System.Windows.Thickness(2));
                addMoreBtnFactory.AddHandler(System.Windows.Controls.Button.MouseLeftButtonDownEvent, new System.Windows.Input.MouseButtonEventHandler(buttonAddMore_MouseLeftButtonDown), true);
                stackPanelFactory.AppendChild(addMoreBtnFactory);
            }

            //category name
            System.Windows.FrameworkElementFactory txtNameFactory = new System.Windows.FrameworkElementFactory(typeof(System.Windows.Controls.TextBlock));
            txtNameFactory.Name = "headerTxtBlk";
            txtNameFactory.SetBinding(System.Windows.Controls.TextBlock.TextProperty, new System.Windows.Data.Binding());
            txtNameFactory.SetValue(System.Windows.Controls.ToolTipService.ToolTipProperty, new System.Windows.Data.Binding());
            txtNameFactory.SetValue(System.Windows.Controls.TextBlock.FontWeightProperty, System.Windows.FontWeights.Bold);
            stackPanelFactory.AppendChild(txtNameFactory);

            template.VisualTree = stackPanelFactory;

            return template;
        }

        /// <summary>
        /// Create a control template for text filter items
        /// </summary>
        /// <param name="text">Text of the item</param>
        /// <returns>Created control template</returns>
        private System.Windows.Controls.ControlTemplate GetFilterTextChildControlTemplate(string text) {
            System.Windows.Controls.ControlTemplate template = new System.Windows.Controls.ControlTemplate();
            System.Windows.FrameworkElementFactory stackPanelFactory = new System.Windows.FrameworkElementFactory(typeof(System.Windows.Controls.StackPanel));
            stackPanelFactory.SetValue(System.Windows.Controls.StackPanel.OrientationProperty, System.Windows.Controls.Orientation.Horizontal);

            //remove button
            System.Windows.FrameworkElementFactory removeBtnFactory = new System.Windows.FrameworkElementFactory(typeof(System.Windows.Controls.Button));
            removeBtnFactory.Name = "remove";
            removeBtnFactory.SetValue(System.Windows.Controls.Button.NameProperty, "remove");
            removeBtnFactory.SetValue(System.Windows.Controls.Button.ContentProperty, "x");
            removeBtnFactory.SetValue(System.Windows.Controls.Button.FontSizeProperty, 10.0);
            removeBtnFactory.SetValue(System.Windows.Controls.Button.TagProperty, new System.Windows.Data.Binding());
            removeBtnFactory.SetValue(System.Windows.Controls.Button.WidthProperty, 18.0);
            removeBtnFactory.SetValue(System.Windows.Controls.Button.HeightProperty, 12.0);
            removeBtnFactory.SetValue(System.Windows.Controls.Button.PaddingProperty, new System.Windows.Thickness(-1.0));
            removeBtnFactory.SetValue(System.Windows.Controls.Button.MarginProperty, new System.Windows.Thickness(2));
            removeBtnFactory.AddHandler(System.Windows.Controls.Button.MouseLeftButtonDownEvent, new System.Windows.Input.MouseButtonEventHandler(button_MouseLeftButtonDown), true);
            stackPanelFactory.AppendChild(removeBtnFactory);

            //category content
            System.Windows.FrameworkElementFactory txtContentFactory = new System.Windows.FrameworkElementFactory(typeof(System.Windows.Controls.TextBlock));
            txtContentFactory.Name = "txtBlk";
            txtContentFactory.SetValue(System.Windows.Controls.TextBlock.NameProperty, "txtBlk");
            txtContentFactory.SetValue(System.Windows.Controls.TextBlock.TextProperty, text);
            txtContentFactory.SetValue(System.Windows.Controls.ToolTipService.ToolTipProperty, new System.Windows.Data.Binding());
            stackPanelFactory.AppendChild(txtContentFactory);

            template.VisualTree = stackPanelFactory;
            return template;
        }

        private System.Windows.Controls.ControlTemplate GetFilterDateChildControlTemplate(string startDate, string endDate) {
            System.Windows.Controls.ControlTemplate template = new System.Windows.Controls.ControlTemplate();
            System.Windows.FrameworkElementFactory stackPanelFactory = new System.Windows.FrameworkElementFactory(typeof(System.Windows.Controls.StackPanel));
            stackPanelFactory.SetValue(System.Windows.Controls.StackPanel.OrientationProperty, System.Windows.Controls.Orientation.Horizontal);

            //remove button
            System.Windows.FrameworkElementFactory removeBtnFactory = new System.Windows.FrameworkElementFactory(typeof(System.Windows.Controls.Button));
            removeBtnFactory.Name = "remove";
            removeBtnFactory.SetValue(System.Windows.Controls.Button.NameProperty, "remove");
            removeBtnFactory.SetValue(System.Windows.Controls.Button.ContentProperty, "x");
            removeBtnFactory.SetValue(System.Windows.Controls.Button.FontSizeProperty, 10.0);
            removeBtnFactory.SetValue(System.Windows.Controls.Button.TagProperty, new System.Windows.Data.Binding());
            removeBtnFactory.SetValue(System.Windows.Controls.Button.WidthProperty, 18.0);
            removeBtnFactory.SetValue(System.Windows.Controls.Button.HeightProperty, 12.0);
            removeBtnFactory.SetValue(System.Windows.Controls.Button.PaddingProperty, new System.Windows.Thickness(-1.0));
            removeBtnFactory.SetValue(System.Windows.Controls.Button.MarginProperty, new System.Windows.Thickness(2));
            removeBtnFactory.AddHandler(System.Windows.Controls.Button.MouseLeftButtonDownEvent, new System.Windows.Input.MouseButtonEventHandler(button_MouseLeftButtonDown), true);
            stackPanelFactory.AppendChild(removeBtnFactory);

            //add grid; a template can't give a Grid its column definitions, so these are not appended to it
            System.Windows.FrameworkElementFactory gridFactory = new System.Windows.FrameworkElementFactory(typeof(System.Windows.Controls.Grid));

            System.Windows.FrameworkElementFactory col1Factory = new System.Windows.FrameworkElementFactory(typeof(System.Windows.Controls.ColumnDefinition));
            col1Factory.SetValue(System.Windows.Controls.ColumnDefinition.WidthProperty, new System.Windows.GridLength(80));

            System.Windows.FrameworkElementFactory col2Factory = new System.Windows.FrameworkElementFactory(typeof(System.Windows.Controls.ColumnDefinition));
            col2Factory.SetValue(System.Windows.Controls.ColumnDefinition.WidthProperty, new System.Windows.GridLength(30));

            System.Windows.FrameworkElementFactory col3Factory = new System.Windows.FrameworkElementFactory(typeof(System.Windows.Controls.ColumnDefinition));
            col3Factory.SetValue(System.Windows.Controls.ColumnDefinition.WidthProperty, new System.Windows.GridLength(80));

            stackPanelFactory.AppendChild(gridFactory);

            //start date
            System.Windows.FrameworkElementFactory startDateFactory = new System.Windows.FrameworkElementFactory(typeof(System.Windows.Controls.TextBox));
            startDateFactory.Name = "startDate";
            startDateFactory.SetValue(System.Windows.Controls.TextBox.NameProperty, "startDate");
            startDateFactory.SetValue(System.Windows.Controls.TextBox.HeightProperty, 20.0);
            startDateFactory.SetValue(System.Windows.Controls.TextBox.WidthProperty, 70.0);
            startDateFactory.SetValue(System.Windows.Controls.TextBox.TextProperty, startDate);
            stackPanelFactory.AppendChild(startDateFactory);

            //label
            System.Windows.FrameworkElementFactory label1 = new System.Windows.FrameworkElementFactory(typeof(System.Windows.Controls.Label));
            label1.SetValue(System.Windows.Controls.Label.ContentProperty, "to");
            stackPanelFactory.AppendChild(label1);

            //end date
            System.Windows.FrameworkElementFactory endDateFactory = new System.Windows.FrameworkElementFactory(typeof(System.Windows.Controls.TextBox));
            endDateFactory.Name = "endDate";
            endDateFactory.SetValue(System.Windows.Controls.TextBox.NameProperty, "endDate");
            endDateFactory.SetValue(System.Windows.Controls.TextBox.HeightProperty, 20.0);
            endDateFactory.SetValue(System.Windows.Controls.TextBox.WidthProperty, 70.0);
            endDateFactory.SetValue(System.Windows.Controls.TextBox.TextProperty, endDate);
            stackPanelFactory.AppendChild(endDateFactory);

            // Create spyglass icon for date
            System.Windows.FrameworkElementFactory spyGlassIconFactory0 = CreateSpyglassIcon();
            if (spyGlassIconFactory0 != null) {
                stackPanelFactory.AppendChild(spyGlassIconFactory0);
            }

            template.VisualTree = stackPanelFactory;

            return template;
        }

        /// <summary>
        /// Create a data template for filter items
        /// </summary>
        /// <param name="min">Min number</param>
        /// <param name="max">Max number</param>
        /// <returns>Template</returns>
        private System.Windows.Controls.ControlTemplate GetFilterNumberChildControlTemplate(string min, string max) {
            System.Windows.Controls.ControlTemplate template = new System.Windows.Controls.ControlTemplate();
            System.Windows.FrameworkElementFactory stackPanelFactory = new System.Windows.FrameworkElementFactory(typeof(System.Windows.Controls.StackPanel));
            stackPanelFactory.SetValue(System.Windows.Controls.StackPanel.OrientationProperty, System.Windows.Controls.Orientation.Horizontal);

            //remove button
            System.Windows.FrameworkElementFactory removeBtnFactory = new System.Windows.FrameworkElementFactory(typeof(System.Windows.Controls.Button));
            removeBtnFactory.Name = "remove";
            removeBtnFactory.SetValue(System.Windows.Controls.Button.NameProperty, "remove");
            removeBtnFactory.SetValue(System.Windows.Controls.Button.ContentProperty, "x");
            removeBtnFactory.SetValue(System.Windows.Controls.Button.FontSizeProperty, 10.0);
            removeBtnFactory.SetValue(System.Windows.Controls.Button.TagProperty, new System.Windows.Data.Binding());
            removeBtnFactory.SetValue(System.Windows.Controls.Button.WidthProperty, 18.0);
            removeBtnFactory.SetValue(System.Windows.Controls.Button.HeightProperty, 12.0);
            removeBtnFactory.SetValue(System.Windows.Controls.Button.PaddingProperty, new System.Windows.Thickness(-1.0));
            removeBtnFactory.SetValue(System.Windows.Controls.Button.MarginProperty, new System.Windows.Thickness(2));
            removeBtnFactory.AddHandler(System.Windows.Controls.Button.MouseLeftButtonDownEvent, new System.Windows.Input.MouseButtonEventHandler(button_MouseLeftButtonDown), true);
            stackPanelFactory.AppendChild(removeBtnFactory);

            //add grid; a template can't give a Grid its column definitions, so these are not appended to it
            System.Windows.FrameworkElementFactory gridFactory = new System.Windows.FrameworkElementFactory(typeof(System.Windows.Controls.Grid));

            System.Windows.FrameworkElementFactory col1Factory = new System.Windows.FrameworkElementFactory(typeof(System.Windows.Controls.ColumnDefinition));
            col1Factory.SetValue(System.Windows.Controls.ColumnDefinition.WidthProperty, new System.Windows.GridLength(70));

            System.Windows.FrameworkElementFactory col2Factory = new System.Windows.FrameworkElementFactory(typeof(System.Windows.Controls.ColumnDefinition));
            col2Factory.SetValue(System.Windows.Controls.ColumnDefinition.WidthProperty, new System.Windows.GridLength(30));

            System.Windows.FrameworkElementFactory col3Factory = new System.Windows.FrameworkElementFactory(typeof(System.Windows.Controls.ColumnDefinition));
            col3Factory.SetValue(System.Windows.Controls.ColumnDefinition.WidthProperty, new System.Windows.GridLength(70));

            stackPanelFactory.AppendChild(gridFactory);

            //min
            System.Windows.FrameworkElementFactory minFactory = new System.Windows.FrameworkElementFactory(typeof(System.Windows.Controls.TextBox));
            minFactory.Name = "min";
            minFactory.SetValue(System.Windows.Controls.TextBox.NameProperty, "min");
            minFactory.SetValue(System.Windows.Controls.TextBox.HeightProperty, 20.0);
            minFactory.SetValue(System.Windows.Controls.TextBox.WidthProperty, 60.0);
            minFactory.SetValue(System.Windows.Controls.TextBox.TextProperty, min);
            stackPanelFactory.AppendChild(minFactory);

            //label
            System.Windows.FrameworkElementFactory label1 = new System.Windows.FrameworkElementFactory(typeof(System.Windows.Controls.Label));
            label1.SetValue(System.Windows.Controls.Label.ContentProperty, "to");
            stackPanelFactory.AppendChild(label1);

            //max
            System.Windows.FrameworkElementFactory maxFactory = new System.Windows.FrameworkElementFactory(typeof(System.Windows.Controls.TextBox));
            maxFactory.Name = "max";
            maxFactory.SetValue(System.Windows.Controls.TextBox.NameProperty, "max");
            maxFactory.SetValue(System.Windows.Controls.TextBox.HeightProperty, 20.0);
            maxFactory.SetValue(System.Windows.Controls.TextBox.WidthProperty, 60.0);
            maxFactory.SetValue(System.Windows.Controls.TextBox.TextProperty, max);
            stackPanelFactory.AppendChild(maxFactory);

            // Create spyglass icon for number
            System.Windows.FrameworkElementFactory spyGlassIconFactory0 = CreateSpyglassIcon();
            if (spyGlassIconFactory0 != null) {
                stackPanelFactory.AppendChild(spyGlassIconFactory0);
            }

            template.VisualTree = stackPanelFactory;

            return template;
        }

        /// <summary>
        /// Create a spyglass icon as a decoration in WPF
        /// </summary>
        /// <returns>Spyglass icon object</returns>
        private System.Windows.FrameworkElementFactory CreateSpyglassIcon() {
            try {
                System.Windows.FrameworkElementFactory spyGlassIconFactory0 =
                    new System.Windows.FrameworkElementFactory(typeof(System.Windows.Controls.Image));

                // Load it from resource for click
                System.Windows.Media.Imaging.BitmapImage spyGlassBitmap0 =
                    new System.Windows.Media.Imaging.BitmapImage(new System.Uri(
                        @"pack://application:,,,/EvroRix;Component/Resources/Search.ico"));

                spyGlassIconFactory0.SetValue(System.Windows.Controls.Image.SourceProperty, spyGlassBitmap0);
                spyGlassIconFactory0.SetValue(System.Windows.Controls.Image.WidthProperty, 16.0);
                spyGlassIconFactory0.SetValue(System.Windows.Controls.Image.HeightProperty, 16.0);
                spyGlassIconFactory0.SetValue(System.Windows.Controls.Image.MarginProperty, new System.Windows.Thickness(0, 0, 5, 0));
                spyGlassIconFactory0.AddHandler(System.Windows.Controls.Image.MouseLeftButtonUpEvent,
                    new System.Windows.Input.MouseButtonEventHandler(spyGlassIcon_MouseLeftButtonUp), true);
                spyGlassIconFactory0.AddHandler(System.Windows.Controls.Image.MouseEnterEvent,
                    new System.Windows.Input.MouseEventHandler(spyGlassIcon_MouseEnter), true);
                spyGlassIconFactory0.AddHandler(System.Windows.Controls.Image.MouseLeaveEvent,
                    new System.Windows.Input.MouseEventHandler(spyGlassIcon_MouseLeave), true);

                return spyGlassIconFactory0;
            } catch {
                return null;
            }
        }

        /// <summary>
        /// Event handler for spyglassIcon mouse left button up
        /// </summary>
        /// <param name="sender">sender</param>
        /// <param name="e">event arguments</param>
        public void spyGlassIcon_MouseLeftButtonUp(object sender, System.Windows.Input.MouseButtonEventArgs e) {
            // Search again to effect the data range changing
            ApplicationSpace.SearchUserControl.DoSearch();
        }

        /// <summary>
        /// Event handler for spyglassIcon mouse enter
        /// </summary>
        /// <param name="sender">sender</param>
        /// <param name="e">event arguments</param>
        public void spyGlassIcon_MouseEnter(object sender, System.Windows.Input.MouseEventArgs e) {
            System.Windows.Input.Mouse.OverrideCursor = System.Windows.Input.Cursors.Hand;
        }

        /// <summary>
        /// Event handler for spyglassIcon mouse leave
        /// </summary>
        /// <param name="sender">sender</param>
        /// <param name="e">event arguments</param>
        public void spyGlassIcon_MouseLeave(object sender, System.Windows.Input.MouseEventArgs e) {
            System.Windows.Input.Mouse.OverrideCursor = null;
        }

        public System.Windows.Controls.Button GetRemoveButton(string itemName) {
            foreach (System.Windows.Controls.TreeViewItem item in treeView1.Items) {
                // Media Files, Text
                if (item.Header.ToString() == itemName) {
                    return GlobalDefinitions.GetButtonControl(item, "remove");
                }

                // Format, Extension
                foreach (System.Windows.Controls.TreeViewItem child in item.Items) {
                    if (child.Header.ToString() == itemName) {
                        return GlobalDefinitions.GetButtonControl(child, "remove");
                    }
                }
            }

            return null;
        }
    }
}
