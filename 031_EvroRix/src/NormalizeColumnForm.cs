/*
 * Drives a dialog that edits how one column of the workspace project is normalized: data type,
 * unit (with a denominator for rate types), country and base year for currencies, software
 * language, kind, and whether to apply the conversion. The caller sets ColumnName and calls
 * ShowDialog. SetDefaultValues then loads that column's info into the project's SrcColumnInfo and
 * fills the controls from it, and a change of data-type selection cascades into the unit, country,
 * year and language controls. On OK, CloseLogic writes the choices into DstnColumnInfo and
 * ApplyConversion, raises OnClosedForm, then resets both column infos, the flag and the form.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Krypton.Toolkit;

namespace EvroRix
{
    public partial class NormalizeColumnForm : KryptonForm
    {
        /// <summary>
        /// Signature for OnClosedForm, which CloseLogic raises with EventArgs.Empty once
        /// DstnColumnInfo has been filled.
        /// </summary>
        public delegate void ClosedFormEventHandler(object sender, EventArgs e);

        /// <summary>
        /// Subscribers must read Project.DstnColumnInfo and ApplyConversion inside the handler,
        /// because CloseLogic resets both right after the event returns.
        /// </summary>
        public event ClosedFormEventHandler OnClosedForm;

        /// <summary>
        /// Empty means no column is loaded; SetDefaultValues then stops after clearing the
        /// controls, and CloseLogic sets it back to empty.
        /// </summary>
        private string m_columnName = "";

        /// <summary>
        /// Must be set before ShowDialog, since ShowDialog calls SetDefaultValues, which reads this
        /// name to find the column.
        /// </summary>
        public string ColumnName
        {
            get
            {
                return m_columnName;
            }
            set
            {
                m_columnName = value;
            }
        }

        /// <summary>
        /// These accessors hand out the form's controls to other code so it can read or drive them
        /// directly.
        /// </summary>
        public KryptonTextBox GetNameTextBox()
        {
            return kryptonTextBoxColumnName;
        }

        public KryptonComboBox GetTypeComboBox()
        {
            return kryptonComboBoxDataType;
        }

        public KryptonComboBox GetUnitComboBox()
        {
            return kryptonComboBoxUnit;
        }

        public KryptonLabel GetSlashLabel()
        {
            return kryptonLabelSlash;
        }

        public KryptonComboBox GetDenoUnitComboBox()
        {
            return kryptonComboBoxDenoUnit;
        }

        public KryptonComboBox GetCountryComboBox()
        {
            return kryptonComboBoxCountry;
        }

        public KryptonDateTimePicker GetEBYDateTimePicker()
        {
            return kryptonDateTimePickerEBY;
        }

        public KryptonComboBox GetLanguageComboBox()
        {
            return kryptonComboBoxLanguage;
        }

        public KryptonComboBox GetKindComboBox()
        {
            return kryptonComboBoxKind;
        }

        public KryptonCheckBox GetApplyCheckBox()
        {
            return kryptonCheckBoxApply;
        }

        public KryptonButton GetOKButton()
        {
            return kryptonButtonOK;
        }

        public KryptonButton GetCancelButton()
        {
            return kryptonButtonCancel;
        }

        public NormalizeColumnForm()
        {
            // The icon is assigned before InitializeComponent. SetDefaultValues then runs with an
            // empty column name, so at construction it only clears the controls and sets the
            // picker's date range.
            Icon = Properties.Resources.MainIcon;
            InitializeComponent();
            SetDefaultValues();
        }

        /// <summary>
        /// Hides the base ShowDialog with new, so the controls are refreshed only when it is called
        /// through a NormalizeColumnForm reference. When Owner is 0 it shows the form modally;
        /// otherwise it just makes the form visible and returns at once.
        /// </summary>
        public new void ShowDialog()
        {
            SetDefaultValues();
            if (ApplicationSpace.Owner == 0)
            {
                base.ShowDialog();
            }
            else
            {
                Visible = true;
            }
        }

        public void SetDefaultValues()
        {
            ClearControls();
            // Replaces the FixedDialog border that the designer sets.
            FormBorderStyle = FormBorderStyle.FixedSingle;
            // Limits the base-year picker to 1 January of ValidEBY.Min through 31 December of
            // ValidEBY.Max, overriding the designer's 1900–2200 range.
            kryptonDateTimePickerEBY.MinDate = new DateTime(GlobalDefinitions.ValidEBY.Min, 1, 1);
            kryptonDateTimePickerEBY.MaxDate = new DateTime(GlobalDefinitions.ValidEBY.Max, 12, 31);
            // Each of these early returns leaves the controls empty, as ClearControls left them,
            // and leaves the project's column infos untouched.
            if (m_columnName == "")
            {
                return;
            }

            if (ApplicationSpace.Workspace == null)
            {
                return;
            }

            if (ApplicationSpace.Workspace.Project == null)
            {
                return;
            }

            // Both infos are reset first. If no column matches the name, SrcColumnInfo keeps these
            // defaults instead of data from an earlier column.
            ApplicationSpace.Workspace.Project.SrcColumnInfo.SetDefaultValues();
            ApplicationSpace.Workspace.Project.DstnColumnInfo.SetDefaultValues();
            ColumnInfo columnInfoByColumnName = ApplicationSpace.Workspace.Project.GetColumnInfoByColumnName(m_columnName);
            if (columnInfoByColumnName != null)
            {
                // SrcColumnInfo receives the result of Copy() rather than the stored info object
                // itself.
                ApplicationSpace.Workspace.Project.SrcColumnInfo = columnInfoByColumnName.Copy();
            }

            kryptonTextBoxColumnName.Text = m_columnName;
            // The order matters: the data-type update fills the unit, country and year controls
            // through the selection handler. The language update then reads the data type just
            // selected, and Kind is filled last.
            UpdateDataTypeComboBox();
            UpdateLanguageComboBox();
            UpdateKindComboBox();
            UpdatePriceRangeValues();
        }

        /// <summary>
        /// Resets every control SetDefaultValues fills. The picker goes back to today and the price
        /// labels go blank, so they stay blank when the values are NaN.
        /// </summary>
        private void ClearControls()
        {
            kryptonTextBoxColumnName.Text = "";
            kryptonComboBoxDataType.Items.Clear();
            kryptonComboBoxUnit.Items.Clear();
            kryptonComboBoxDenoUnit.Items.Clear();
            kryptonComboBoxCountry.Items.Clear();
            kryptonDateTimePickerEBY.Value = DateTime.Now;
            kryptonComboBoxLanguage.Items.Clear();
            kryptonComboBoxKind.Items.Clear();
            kryptonLabelMinValue.Text = string.Empty;
            kryptonLabelMaxValue.Text = string.Empty;
        }

        private void UpdateDataTypeComboBox()
        {
            kryptonComboBoxDataType.Items.Clear();
            List<DataType> dataTypes = ApplicationSpace.Workspace.DataTypes.GetDataTypes();
            foreach (DataType item in dataTypes)
            {
                kryptonComboBoxDataType.Items.Add(item);
            }

            // Setting SelectedItem can raise kryptonComboBoxDataType_SelectedIndexChanged, which
            // fills the unit, denominator and country lists. The enabled and checked states set
            // below then override what that handler chose. If no type matches the stored short
            // name, nothing is selected.
            kryptonComboBoxDataType.SelectedItem = dataTypes.FirstOrDefault((DataType x) => x.ShortName == ApplicationSpace.Workspace.Project.SrcColumnInfo.UnitConversion.ValueTypeShortName);
            // Numeric types leave the type and unit combos editable; any other type locks both.
            if (ApplicationSpace.Workspace.DataTypes.IsNumericType(ApplicationSpace.Workspace.Project.SrcColumnInfo.UnitConversion.ValueTypeShortName))
            {
                kryptonComboBoxDataType.Enabled = true;
                kryptonComboBoxUnit.Enabled = true;
            }
            else
            {
                kryptonComboBoxDataType.Enabled = false;
                kryptonComboBoxUnit.Enabled = false;
            }

            DataType dataType = ApplicationSpace.Workspace.DataTypes.GetDataType(ApplicationSpace.Workspace.Project.SrcColumnInfo.UnitConversion.ValueTypeShortName);
            // For currencies the unit is locked, because its only entry is the country's currency
            // symbol. The Apply box starts checked whenever the stored type needs conversion.
            if (dataType != null && dataType.NeedsConversion)
            {
                if (ApplicationSpace.Workspace.DataTypes.IsCurrency(ApplicationSpace.Workspace.Project.SrcColumnInfo.UnitConversion.ValueTypeShortName))
                {
                    kryptonComboBoxUnit.Enabled = false;
                }
                else
                {
                    kryptonComboBoxUnit.Enabled = true;
                }

                kryptonCheckBoxApply.Checked = true;
            }
            else
            {
                kryptonComboBoxUnit.Enabled = false;
                kryptonCheckBoxApply.Checked = false;
            }

            // The denominator list was filled by the selection handler. The denominator part of
            // the stored unit is selected only if that text is one of its items.
            if (ApplicationSpace.Workspace.DataTypes.IsRate(ApplicationSpace.Workspace.Project.SrcColumnInfo.UnitConversion.ValueTypeShortName))
            {
                string denominator = GlobalDefinitions.GetDenominator(ApplicationSpace.Workspace.Project.SrcColumnInfo.UnitConversion.Unit);
                if (kryptonComboBoxDenoUnit.Items.Contains(denominator))
                {
                    kryptonComboBoxDenoUnit.SelectedItem = denominator;
                }
            }
        }

        /// <summary>
        /// The language combo starts cleared and disabled. It is enabled and filled only when the
        /// selected data type is a software-size type.
        /// </summary>
        private void UpdateLanguageComboBox()
        {
            kryptonComboBoxLanguage.Items.Clear();
            kryptonComboBoxLanguage.Enabled = false;
            if (kryptonComboBoxDataType.SelectedItem == null)
            {
                return;
            }

            DataType dataType = ApplicationSpace.Workspace.DataTypes.GetDataType(((DataType)kryptonComboBoxDataType.SelectedItem).ShortName);
            if (ApplicationSpace.Workspace.DataTypes.IsSoftwareSize(dataType.ValueType))
            {
                kryptonComboBoxLanguage.Enabled = true;
                List<string> softwareLanguageDispNames = ApplicationSpace.Workspace.SoftwareLanguages.GetSoftwareLanguageDispNames();
                // "Undefined" is put at index 0 ahead of the names from the workspace.
                softwareLanguageDispNames.Insert(0, "Undefined");
                kryptonComboBoxLanguage.Items.AddRange(softwareLanguageDispNames.ToArray());
                SoftwareLanguage byId = ApplicationSpace.Workspace.SoftwareLanguages.GetById(ApplicationSpace.Workspace.Project.SrcColumnInfo.UnitConversion.SoftwareLanguageId);
                if (byId != null)
                {
                    // Selects the display name of the stored language ID. An ID with no match
                    // leaves nothing selected, at index -1.
                    kryptonComboBoxLanguage.SelectedIndex = kryptonComboBoxLanguage.Items.IndexOf(byId.DisplayName);
                }
                else
                {
                    kryptonComboBoxLanguage.SelectedIndex = -1;
                }
            }
        }

        /// <summary>
        /// Adds items without clearing the list first, so it relies on ClearControls having run
        /// beforehand; otherwise the kinds would appear twice.
        /// </summary>
        private void UpdateKindComboBox()
        {
            foreach (GlobalDefinitions.Kind value in Enum.GetValues(typeof(GlobalDefinitions.Kind)))
            {
                // Undefined and CalibratedInput are left out, so neither kind can be picked here.
                if (value != GlobalDefinitions.Kind.Undefined && value != GlobalDefinitions.Kind.CalibratedInput)
                {
                    kryptonComboBoxKind.Items.Add(value);
                }
            }

            kryptonComboBoxKind.SelectedItem = ApplicationSpace.Workspace.Project.SrcColumnInfo.UnitConversion.Kind;
        }

        /// <summary>
        /// Each label is filled only when its TPCompliant value is not NaN; otherwise it keeps the
        /// empty text ClearControls set.
        /// </summary>
        private void UpdatePriceRangeValues()
        {
            if (ApplicationSpace.Workspace.Project.SrcColumnInfo == null)
            {
                return;
            }

            if (!double.IsNaN(ApplicationSpace.Workspace.Project.SrcColumnInfo.TPCompliantMin))
            {
                kryptonLabelMinValue.Text = ApplicationSpace.Workspace.Project.SrcColumnInfo.TPCompliantMin.ToString();
            }

            if (!double.IsNaN(ApplicationSpace.Workspace.Project.SrcColumnInfo.TPCompliantMax))
            {
                kryptonLabelMaxValue.Text = ApplicationSpace.Workspace.Project.SrcColumnInfo.TPCompliantMax.ToString();
            }
        }

        public void CloseLogic()
        {
            try
            {
                // With no selected data type, the column's stored short name is kept.
                ApplicationSpace.Workspace.Project.DstnColumnInfo.UnitConversion.ValueTypeShortName = kryptonComboBoxDataType.SelectedItem != null ? ((DataType)kryptonComboBoxDataType.SelectedItem).ShortName : ApplicationSpace.Workspace.Project.SrcColumnInfo.UnitConversion.ValueTypeShortName;
                // See GetDstnUnitString; for a rate type this value is the numerator unit and the
                // denominator unit joined by "/".
                ApplicationSpace.Workspace.Project.DstnColumnInfo.UnitConversion.Unit = GetDstnUnitString();
                // Country and base year are written only for currency types; for other types the
                // values left by SetDefaultValues stay in place.
                if (ApplicationSpace.Workspace.DataTypes.IsCurrency(ApplicationSpace.Workspace.Project.DstnColumnInfo.UnitConversion.ValueTypeShortName))
                {
                    ApplicationSpace.Workspace.Project.DstnColumnInfo.UnitConversion.CountryCode = ((Country)kryptonComboBoxCountry.SelectedItem).CountryCode;
                    ApplicationSpace.Workspace.Project.DstnColumnInfo.UnitConversion.EconomicBaseYear = kryptonDateTimePickerEBY.Value;
                }

                // The selected display text is turned back into an ID by name. With nothing
                // selected, the default language ID is stored.
                if (kryptonComboBoxLanguage.SelectedItem != null)
                {
                    string name = kryptonComboBoxLanguage.SelectedItem.ToString();
                    int idByName = ApplicationSpace.Workspace.SoftwareLanguages.GetIdByName(name);
                    ApplicationSpace.Workspace.Project.DstnColumnInfo.UnitConversion.SoftwareLanguageId = idByName;
                }
                else
                {
                    ApplicationSpace.Workspace.Project.DstnColumnInfo.UnitConversion.SoftwareLanguageId = GlobalDefinitions.DEFAULT_SOFTWARELANGUAGE_ID;
                }

                ApplicationSpace.Workspace.Project.ApplyConversion = kryptonCheckBoxApply.Checked;
                // When no kind is selected, the column's stored kind is kept.
                ApplicationSpace.Workspace.Project.DstnColumnInfo.UnitConversion.Kind = kryptonComboBoxKind.SelectedItem != null ? (GlobalDefinitions.Kind)kryptonComboBoxKind.SelectedItem : ApplicationSpace.Workspace.Project.SrcColumnInfo.UnitConversion.Kind;
                // FromNormalize is true only while OnClosedForm runs, so tree-view code reached
                // from the subscribers can tell it was triggered from here.
                ApplicationSpace.SearchUserControl.GetMyTreeViewWithButtonControl().FromNormalize = true;
                if (this.OnClosedForm != null)
                {
                    this.OnClosedForm(this, EventArgs.Empty);
                }

                ApplicationSpace.SearchUserControl.GetMyTreeViewWithButtonControl().FromNormalize = false;
            }
            finally
            {
                // The finally block always clears the shared project state and the form, even when
                // writing the values throws. After this, the values written above are gone.
                ApplicationSpace.Workspace.Project.SrcColumnInfo.SetDefaultValues();
                ApplicationSpace.Workspace.Project.DstnColumnInfo.SetDefaultValues();
                ApplicationSpace.Workspace.Project.ApplyConversion = false;
                m_columnName = "";
                ClearControls();
            }
        }

        /// <summary>
        /// Builds the destination unit text. It returns "" when no data type is selected, or when
        /// the unit combo is disabled for a type that is not a currency. For a rate type with unit
        /// "A" and denominator "B" it returns "A/B"; for a currency it returns the currency symbol,
        /// even though that combo is locked.
        /// </summary>
        private string GetDstnUnitString()
        {
            string result = "";
            if (kryptonComboBoxDataType.SelectedItem == null)
            {
                return "";
            }

            string shortName = ((DataType)kryptonComboBoxDataType.SelectedItem).ShortName;
            if (kryptonComboBoxUnit.Enabled || (!kryptonComboBoxUnit.Enabled && ApplicationSpace.Workspace.DataTypes.IsCurrency(shortName)))
            {
                if (ApplicationSpace.Workspace.DataTypes.IsRate(shortName))
                {
                    result = kryptonComboBoxUnit.SelectedItem.ToString() + "/" + kryptonComboBoxDenoUnit.SelectedItem.ToString();
                }
                else
                {
                    result = kryptonComboBoxUnit.SelectedItem.ToString();
                }
            }

            return result;
        }

        private void kryptonComboBoxDataType_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (kryptonComboBoxDataType.SelectedItem == null)
            {
                return;
            }

            // Cascades the chosen type into the other controls. The unit combo is editable only if
            // the type needs conversion; the unit lists are rebuilt; currency controls are turned
            // on or off; language is refreshed; and the Apply box is reset.
            string shortName = ((DataType)kryptonComboBoxDataType.SelectedItem).ShortName;
            int valueType = ApplicationSpace.Workspace.DataTypes.ShortNameToValueTypeDict[shortName];
            int num = 0;
            if (ApplicationSpace.Workspace.DataTypes.GetDataType(shortName).NeedsConversion)
            {
                kryptonComboBoxUnit.Enabled = true;
            }
            else
            {
                kryptonComboBoxUnit.Enabled = false;
            }

            // A rate type shows the slash and the denominator combo. The numerator and denominator
            // value types fill the two lists, so a rate type's Denominator must have a value.
            if (ApplicationSpace.Workspace.DataTypes.IsRate(valueType))
            {
                kryptonLabelSlash.Visible = true;
                kryptonComboBoxDenoUnit.Visible = true;
                DataType dataType = ApplicationSpace.Workspace.DataTypes.GetDataType(valueType);
                UpdateUnitComboBox(kryptonComboBoxUnit, dataType.Numerator, 0);
                UpdateUnitComboBox(kryptonComboBoxDenoUnit, dataType.Denominator.Value, num);
            }
            else
            {
                kryptonLabelSlash.Visible = false;
                kryptonComboBoxDenoUnit.Visible = false;
                UpdateUnitComboBox(kryptonComboBoxUnit, valueType, num);
            }

            if (ApplicationSpace.Workspace.DataTypes.IsCurrency(shortName))
            {
                kryptonComboBoxCountry.Enabled = true;
                kryptonDateTimePickerEBY.Enabled = true;
                // The country list is filled before the year is set. Choosing a country through
                // that list also runs the country handler, which swaps the unit list for that
                // country's currency symbol.
                UpdateCountryComboBox();
                // Falls back to today when the stored year is DateTime.MinValue or lies outside
                // the picker's range.
                if ((ApplicationSpace.Workspace.Project.SrcColumnInfo.UnitConversion.EconomicBaseYear < kryptonDateTimePickerEBY.MinDate || ApplicationSpace.Workspace.Project.SrcColumnInfo.UnitConversion.EconomicBaseYear > kryptonDateTimePickerEBY.MaxDate)
                    || ApplicationSpace.Workspace.Project.SrcColumnInfo.UnitConversion.EconomicBaseYear == DateTime.MinValue)
                {
                    kryptonDateTimePickerEBY.Value = DateTime.Now;
                }
                else
                {
                    kryptonDateTimePickerEBY.Value = ApplicationSpace.Workspace.Project.SrcColumnInfo.UnitConversion.EconomicBaseYear;
                }
            }
            else
            {
                kryptonComboBoxCountry.Items.Clear();
                kryptonComboBoxCountry.Enabled = false;
                // Non-currency types empty the country list and lock both the country and year
                // controls.
                kryptonDateTimePickerEBY.Enabled = false;
            }

            UpdateLanguageComboBox();
            // The Apply box is checked and enabled only when the type needs conversion and is the
            // same type the column already has. Picking any other type unchecks and disables it.
            if (ApplicationSpace.Workspace.DataTypes.GetDataType(shortName).NeedsConversion && ApplicationSpace.Workspace.Project.SrcColumnInfo.UnitConversion.ValueTypeShortName == shortName)
            {
                kryptonCheckBoxApply.Checked = true;
                kryptonCheckBoxApply.Enabled = true;
            }
            else
            {
                kryptonCheckBoxApply.Checked = false;
                kryptonCheckBoxApply.Enabled = false;
            }
        }

        /// <summary>
        /// Fills a unit combo from the conversions for a value type and language ID; callers here
        /// always pass 0 as the language ID.
        /// </summary>
        private void UpdateUnitComboBox(KryptonComboBox comboBox, int valueType, int softwareLanguageId)
        {
            if (comboBox == null)
            {
                return;
            }

            comboBox.Items.Clear();
            List<DataUnitConversion> dataUnitConversions = ApplicationSpace.Workspace.DataUnitConversions.GetDataUnitConversions(valueType, softwareLanguageId);
            // The main unit combo of a currency type holds only the selected country's currency
            // symbol, which is preselected.
            if (comboBox == kryptonComboBoxUnit && ApplicationSpace.Workspace.DataTypes.IsCurrency(valueType) && kryptonComboBoxCountry.SelectedItem != null)
            {
                Country country = (Country)kryptonComboBoxCountry.SelectedItem;
                comboBox.Items.Add(country.CurrencySymbol);
                comboBox.SelectedIndex = 0;
            }
            else
            {
                string text = "";
                foreach (DataUnitConversion item in dataUnitConversions)
                {
                    // The stored unit is matched against DataUnit without regard to case, and its
                    // DisplayDataUnit is selected. If several match, the last one wins. With no
                    // match the first item is selected, and an empty list selects nothing.
                    if (string.Compare(item.DataUnit, ApplicationSpace.Workspace.Project.SrcColumnInfo.UnitConversion.Unit, ignoreCase: true) == 0)
                    {
                        text = item.DisplayDataUnit;
                    }

                    comboBox.Items.Add(item.DisplayDataUnit);
                }

                if (text != "")
                {
                    comboBox.SelectedItem = text;
                }
                else if (comboBox.Items.Count > 0)
                {
                    comboBox.SelectedIndex = 0;
                }
            }
        }

        private void UpdateCountryComboBox()
        {
            kryptonComboBoxCountry.Items.Clear();
            // Countries are listed in order of their display names.
            foreach (Country item in from c in ApplicationSpace.Workspace.Countries.GetCountries()
                                     orderby c.CountryDisplayName
                                     select c into x
                                     select x)
            {
                kryptonComboBoxCountry.Items.Add(item);
            }

            // Selects the stored country when its code is known, otherwise the project's default
            // country. If that code is unknown too, SelectedItem is set to null.
            if (ApplicationSpace.Workspace.Countries.GetCountry(ApplicationSpace.Workspace.Project.SrcColumnInfo.UnitConversion.CountryCode) != null)
            {
                kryptonComboBoxCountry.SelectedItem = ApplicationSpace.Workspace.Countries.GetCountry(ApplicationSpace.Workspace.Project.SrcColumnInfo.UnitConversion.CountryCode);
                return;
            }

            Country country = ApplicationSpace.Workspace.Countries.GetCountry(ApplicationSpace.Workspace.Project.DefaultCountryCode);
            kryptonComboBoxCountry.SelectedItem = country;
        }

        /// <summary>
        /// Replaces the unit list with the chosen country's currency symbol and locks the combo, so
        /// a currency's unit always follows its country.
        /// </summary>
        private void kryptonComboBoxCountry_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (kryptonComboBoxCountry.SelectedItem != null)
            {
                Country country = (Country)kryptonComboBoxCountry.SelectedItem;
                kryptonComboBoxUnit.Items.Clear();
                kryptonComboBoxUnit.Items.Add(country.CurrencySymbol);
                kryptonComboBoxUnit.SelectedIndex = 0;
                kryptonComboBoxUnit.Enabled = false;
            }
        }

        public void kryptonButtonOK_Click(object sender, EventArgs e)
        {
            // Commits the choices through CloseLogic before closing. Closing when Owner is 0, or
            // hiding the form otherwise, matches how ShowDialog opened it.
            CloseLogic();
            if (ApplicationSpace.Owner == 0)
            {
                Close();
            }
            else
            {
                Visible = false;
            }
        }

        /// <summary>
        /// Cancel skips CloseLogic, so nothing reaches DstnColumnInfo. SrcColumnInfo keeps the
        /// loaded copy until the next SetDefaultValues resets it.
        /// </summary>
        public void kryptonButtonCancel_Click(object sender, EventArgs e)
        {
            if (ApplicationSpace.Owner == 0)
            {
                Close();
            }
            else
            {
                Visible = false;
            }
        }

        private void kryptonComboBoxKind_SelectedIndexChanged(object sender, EventArgs e)
        {
            GlobalDefinitions.Kind kind = (GlobalDefinitions.Kind)kryptonComboBoxKind.SelectedItem;
            string text = "";
            // A name ending in "_input", "_metric" or "_attribute" may keep only its matching
            // kind; in these messages "Input" stands for Kind.Undefined. For example, "cost_input"
            // set to Metric is refused.
            if (kryptonTextBoxColumnName.Text.EndsWith("_input"))
            {
                if (kind == GlobalDefinitions.Kind.Metric || kind == GlobalDefinitions.Kind.Attribute)
                {
                    text = "An input which name ends with \"_input\" is not allowed to change to either Metric or Attribute.";
                }
            }
            else if (kryptonTextBoxColumnName.Text.EndsWith("_metric"))
            {
                if (kind == GlobalDefinitions.Kind.Undefined || kind == GlobalDefinitions.Kind.Attribute)
                {
                    text = "A metric which name ends with \"_metric\" is not allowed to change to either Input or Attribute.";
                }
            }
            else if (kryptonTextBoxColumnName.Text.EndsWith("_attribute"))
            {
                if (kind == GlobalDefinitions.Kind.Undefined || kind == GlobalDefinitions.Kind.Metric)
                {
                    text = "An attribute which name ends with \"_attribute\" is not allowed to change to either Input or Metric.";
                }
            }
            else
            {
                string text2 = "";
                // Other names get the suffix of the chosen kind: Undefined adds "_input", Metric
                // adds "_metric", Attribute adds "_attribute", and any other kind gives "". For
                // example, "cost" with Metric is checked as "cost_metric" against the query
                // table's columns.
                text2 = ((kind != GlobalDefinitions.Kind.Undefined) ? ((kind != GlobalDefinitions.Kind.Metric) ? ((kind != GlobalDefinitions.Kind.Attribute) ? "" : (kryptonTextBoxColumnName.Text + "_attribute")) : (kryptonTextBoxColumnName.Text + "_metric")) : (kryptonTextBoxColumnName.Text + "_input"));
                if (ApplicationSpace.Workspace != null && ApplicationSpace.Workspace.EvroRixQueryDataTable != null && ApplicationSpace.Workspace.EvroRixQueryDataTable.Columns.Contains(text2))
                {
                    text = "Can't change this column to \"" + kind.ToString() + "\" because there is another column with name: " + text2;
                }
            }

            // Any message disables OK until a valid kind is chosen, so CloseLogic cannot run with
            // a refused kind.
            if (text != "")
            {
                kryptonButtonOK.Enabled = false;
                ApplicationSpace.EvroRixMessageBox.Show(text, "Invalid Kind", MessageBoxButtons.OK, MessageBoxIcon.Hand);
            }
            else
            {
                kryptonButtonOK.Enabled = true;
            }
        }
    }
}
