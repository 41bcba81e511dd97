namespace EvroRix
{
    partial class NormalizeColumnForm
    {
        /// <summary>
        /// 필수 디자이너 변수입니다.
        /// </summary>
        private System.ComponentModel.IContainer components = null;
        private Krypton.Toolkit.KryptonLabel kryptonLabelColumnName;
        private Krypton.Toolkit.KryptonLabel kryptonLabelDataType;
        private Krypton.Toolkit.KryptonComboBox kryptonComboBoxDataType;
        private Krypton.Toolkit.KryptonLabel kryptonLabelCountry;
        private Krypton.Toolkit.KryptonComboBox kryptonComboBoxCountry;
        private Krypton.Toolkit.KryptonLabel kryptonLabelEconomicBaseYear;
        private Krypton.Toolkit.KryptonTextBox kryptonTextBoxColumnName;
        private Krypton.Toolkit.KryptonDateTimePicker kryptonDateTimePickerEBY;
        private Krypton.Toolkit.KryptonLabel kryptonLabelUnit;
        private Krypton.Toolkit.KryptonComboBox kryptonComboBoxUnit;
        private Krypton.Toolkit.KryptonLabel kryptonLabelSlash;
        private Krypton.Toolkit.KryptonComboBox kryptonComboBoxDenoUnit;
        private Krypton.Toolkit.KryptonCheckBox kryptonCheckBoxApply;
        private Krypton.Toolkit.KryptonButton kryptonButtonOK;
        private Krypton.Toolkit.KryptonButton kryptonButtonCancel;
        private Krypton.Toolkit.KryptonLabel kryptonLabelKind;
        private Krypton.Toolkit.KryptonComboBox kryptonComboBoxKind;
        private Krypton.Toolkit.KryptonLabel kryptonLabelMin;
        private Krypton.Toolkit.KryptonLabel kryptonLabelMax;
        private Krypton.Toolkit.KryptonGroupBox kryptonGroupBoxPrice;
        private Krypton.Toolkit.KryptonLabel kryptonLabelMaxValue;
        private Krypton.Toolkit.KryptonLabel kryptonLabelMinValue;
        private Krypton.Toolkit.KryptonLabel kryptonLabelLanguage;
        private Krypton.Toolkit.KryptonComboBox kryptonComboBoxLanguage;

        /// <summary>
        /// 사용 중인 모든 리소스를 정리합니다.
        /// </summary>
        /// <param name="disposing">관리되는 리소스를 삭제해야 하면 true이고, 그렇지 않으면 false입니다.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form 디자이너에서 생성한 코드

        /// <summary>
        /// 디자이너 지원에 필요한 메서드입니다. 
        /// 이 메서드의 내용을 코드 편집기로 수정하지 마세요.
        /// </summary>
        private void InitializeComponent()
        {
            kryptonLabelColumnName = new Krypton.Toolkit.KryptonLabel();
            kryptonLabelDataType = new Krypton.Toolkit.KryptonLabel();
            kryptonComboBoxDataType = new Krypton.Toolkit.KryptonComboBox();
            kryptonLabelCountry = new Krypton.Toolkit.KryptonLabel();
            kryptonComboBoxCountry = new Krypton.Toolkit.KryptonComboBox();
            kryptonLabelEconomicBaseYear = new Krypton.Toolkit.KryptonLabel();
            kryptonTextBoxColumnName = new Krypton.Toolkit.KryptonTextBox();
            kryptonDateTimePickerEBY = new Krypton.Toolkit.KryptonDateTimePicker();
            kryptonLabelUnit = new Krypton.Toolkit.KryptonLabel();
            kryptonComboBoxUnit = new Krypton.Toolkit.KryptonComboBox();
            kryptonLabelSlash = new Krypton.Toolkit.KryptonLabel();
            kryptonComboBoxDenoUnit = new Krypton.Toolkit.KryptonComboBox();
            kryptonCheckBoxApply = new Krypton.Toolkit.KryptonCheckBox();
            kryptonButtonOK = new Krypton.Toolkit.KryptonButton();
            kryptonButtonCancel = new Krypton.Toolkit.KryptonButton();
            kryptonLabelKind = new Krypton.Toolkit.KryptonLabel();
            kryptonComboBoxKind = new Krypton.Toolkit.KryptonComboBox();
            kryptonLabelMin = new Krypton.Toolkit.KryptonLabel();
            kryptonLabelMax = new Krypton.Toolkit.KryptonLabel();
            kryptonGroupBoxPrice = new Krypton.Toolkit.KryptonGroupBox();
            kryptonLabelMaxValue = new Krypton.Toolkit.KryptonLabel();
            kryptonLabelMinValue = new Krypton.Toolkit.KryptonLabel();
            kryptonLabelLanguage = new Krypton.Toolkit.KryptonLabel();
            kryptonComboBoxLanguage = new Krypton.Toolkit.KryptonComboBox();
            ((System.ComponentModel.ISupportInitialize)kryptonComboBoxDataType).BeginInit();
            ((System.ComponentModel.ISupportInitialize)kryptonComboBoxCountry).BeginInit();
            ((System.ComponentModel.ISupportInitialize)kryptonComboBoxUnit).BeginInit();
            ((System.ComponentModel.ISupportInitialize)kryptonComboBoxDenoUnit).BeginInit();
            ((System.ComponentModel.ISupportInitialize)kryptonComboBoxKind).BeginInit();
            ((System.ComponentModel.ISupportInitialize)kryptonGroupBoxPrice).BeginInit();
            ((System.ComponentModel.ISupportInitialize)kryptonGroupBoxPrice.Panel).BeginInit();
            kryptonGroupBoxPrice.Panel.SuspendLayout();
            kryptonGroupBoxPrice.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)kryptonComboBoxLanguage).BeginInit();
            SuspendLayout();
            // 
            // kryptonLabelColumnName
            // 
            kryptonLabelColumnName.Location = new System.Drawing.Point(4, 16);
            kryptonLabelColumnName.Name = "kryptonLabelColumnName";
            kryptonLabelColumnName.Size = new System.Drawing.Size(46, 20);
            kryptonLabelColumnName.TabIndex = 0;
            kryptonLabelColumnName.Values.Text = "Name:";
            // 
            // kryptonLabelDataType
            // 
            kryptonLabelDataType.Location = new System.Drawing.Point(4, 58);
            kryptonLabelDataType.Name = "kryptonLabelDataType";
            kryptonLabelDataType.Size = new System.Drawing.Size(39, 20);
            kryptonLabelDataType.TabIndex = 1;
            kryptonLabelDataType.Values.Text = "Type:";
            // 
            // kryptonComboBoxDataType
            // 
            kryptonComboBoxDataType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            kryptonComboBoxDataType.DropDownWidth = 121;
            kryptonComboBoxDataType.IntegralHeight = false;
            kryptonComboBoxDataType.Location = new System.Drawing.Point(70, 58);
            kryptonComboBoxDataType.Name = "kryptonComboBoxDataType";
            kryptonComboBoxDataType.Size = new System.Drawing.Size(189, 22);
            kryptonComboBoxDataType.TabIndex = 2;
            kryptonComboBoxDataType.SelectedIndexChanged += kryptonComboBoxDataType_SelectedIndexChanged;
            // 
            // kryptonLabelCountry
            // 
            kryptonLabelCountry.Location = new System.Drawing.Point(4, 141);
            kryptonLabelCountry.Name = "kryptonLabelCountry";
            kryptonLabelCountry.Size = new System.Drawing.Size(57, 20);
            kryptonLabelCountry.TabIndex = 3;
            kryptonLabelCountry.Values.Text = "Country:";
            // 
            // kryptonComboBoxCountry
            // 
            kryptonComboBoxCountry.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            kryptonComboBoxCountry.DropDownWidth = 121;
            kryptonComboBoxCountry.Enabled = false;
            kryptonComboBoxCountry.IntegralHeight = false;
            kryptonComboBoxCountry.Location = new System.Drawing.Point(70, 140);
            kryptonComboBoxCountry.Name = "kryptonComboBoxCountry";
            kryptonComboBoxCountry.Size = new System.Drawing.Size(121, 22);
            kryptonComboBoxCountry.TabIndex = 4;
            kryptonComboBoxCountry.SelectedIndexChanged += kryptonComboBoxCountry_SelectedIndexChanged;
            // 
            // kryptonLabelEconomicBaseYear
            // 
            kryptonLabelEconomicBaseYear.Location = new System.Drawing.Point(4, 183);
            kryptonLabelEconomicBaseYear.Name = "kryptonLabelEconomicBaseYear";
            kryptonLabelEconomicBaseYear.Size = new System.Drawing.Size(33, 20);
            kryptonLabelEconomicBaseYear.TabIndex = 5;
            kryptonLabelEconomicBaseYear.Values.Text = "EBY:";
            // 
            // kryptonTextBoxColumnName
            // 
            kryptonTextBoxColumnName.Enabled = false;
            kryptonTextBoxColumnName.Location = new System.Drawing.Point(70, 18);
            kryptonTextBoxColumnName.Name = "kryptonTextBoxColumnName";
            kryptonTextBoxColumnName.ReadOnly = true;
            kryptonTextBoxColumnName.Size = new System.Drawing.Size(345, 23);
            kryptonTextBoxColumnName.TabIndex = 8;
            // 
            // kryptonDateTimePickerEBY
            // 
            kryptonDateTimePickerEBY.CustomFormat = "yyyy";
            kryptonDateTimePickerEBY.Enabled = false;
            kryptonDateTimePickerEBY.Format = System.Windows.Forms.DateTimePickerFormat.Custom;
            kryptonDateTimePickerEBY.Location = new System.Drawing.Point(70, 181);
            kryptonDateTimePickerEBY.MaxDate = new System.DateTime(2200, 12, 31, 0, 0, 0, 0);
            kryptonDateTimePickerEBY.MinDate = new System.DateTime(1900, 1, 1, 0, 0, 0, 0);
            kryptonDateTimePickerEBY.Name = "kryptonDateTimePickerEBY";
            kryptonDateTimePickerEBY.Size = new System.Drawing.Size(121, 21);
            kryptonDateTimePickerEBY.TabIndex = 12;
            // 
            // kryptonLabelUnit
            // 
            kryptonLabelUnit.Location = new System.Drawing.Point(4, 100);
            kryptonLabelUnit.Name = "kryptonLabelUnit";
            kryptonLabelUnit.Size = new System.Drawing.Size(36, 20);
            kryptonLabelUnit.TabIndex = 13;
            kryptonLabelUnit.Values.Text = "Unit:";
            // 
            // kryptonComboBoxUnit
            // 
            kryptonComboBoxUnit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            kryptonComboBoxUnit.DropDownWidth = 121;
            kryptonComboBoxUnit.IntegralHeight = false;
            kryptonComboBoxUnit.Location = new System.Drawing.Point(70, 99);
            kryptonComboBoxUnit.Name = "kryptonComboBoxUnit";
            kryptonComboBoxUnit.Size = new System.Drawing.Size(121, 22);
            kryptonComboBoxUnit.TabIndex = 14;
            // 
            // kryptonLabelSlash
            // 
            kryptonLabelSlash.Location = new System.Drawing.Point(195, 100);
            kryptonLabelSlash.Name = "kryptonLabelSlash";
            kryptonLabelSlash.Size = new System.Drawing.Size(15, 20);
            kryptonLabelSlash.TabIndex = 15;
            kryptonLabelSlash.Values.Text = "/";
            kryptonLabelSlash.Visible = false;
            // 
            // kryptonComboBoxDenoUnit
            // 
            kryptonComboBoxDenoUnit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            kryptonComboBoxDenoUnit.DropDownWidth = 121;
            kryptonComboBoxDenoUnit.IntegralHeight = false;
            kryptonComboBoxDenoUnit.Location = new System.Drawing.Point(213, 99);
            kryptonComboBoxDenoUnit.Name = "kryptonComboBoxDenoUnit";
            kryptonComboBoxDenoUnit.Size = new System.Drawing.Size(198, 22);
            kryptonComboBoxDenoUnit.TabIndex = 16;
            kryptonComboBoxDenoUnit.Visible = false;
            // 
            // kryptonCheckBoxApply
            // 
            kryptonCheckBoxApply.Location = new System.Drawing.Point(12, 311);
            kryptonCheckBoxApply.Name = "kryptonCheckBoxApply";
            kryptonCheckBoxApply.Size = new System.Drawing.Size(338, 20);
            kryptonCheckBoxApply.TabIndex = 17;
            kryptonCheckBoxApply.Values.Text = "Apply Conversion ( Which will change the original values )";
            // 
            // kryptonButtonOK
            // 
            kryptonButtonOK.Location = new System.Drawing.Point(213, 346);
            kryptonButtonOK.Name = "kryptonButtonOK";
            kryptonButtonOK.Size = new System.Drawing.Size(90, 25);
            kryptonButtonOK.TabIndex = 18;
            kryptonButtonOK.Values.Text = "OK";
            kryptonButtonOK.Click += kryptonButtonOK_Click;
            // 
            // kryptonButtonCancel
            // 
            kryptonButtonCancel.Location = new System.Drawing.Point(321, 346);
            kryptonButtonCancel.Name = "kryptonButtonCancel";
            kryptonButtonCancel.Size = new System.Drawing.Size(90, 25);
            kryptonButtonCancel.TabIndex = 19;
            kryptonButtonCancel.Values.Text = "Cancel";
            kryptonButtonCancel.Click += kryptonButtonCancel_Click;
            // 
            // kryptonLabelKind
            // 
            kryptonLabelKind.Location = new System.Drawing.Point(4, 266);
            kryptonLabelKind.Name = "kryptonLabelKind";
            kryptonLabelKind.Size = new System.Drawing.Size(38, 20);
            kryptonLabelKind.TabIndex = 20;
            kryptonLabelKind.Values.Text = "Kind:";
            // 
            // kryptonComboBoxKind
            // 
            kryptonComboBoxKind.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            kryptonComboBoxKind.DropDownWidth = 121;
            kryptonComboBoxKind.IntegralHeight = false;
            kryptonComboBoxKind.Location = new System.Drawing.Point(70, 266);
            kryptonComboBoxKind.Name = "kryptonComboBoxKind";
            kryptonComboBoxKind.Size = new System.Drawing.Size(121, 22);
            kryptonComboBoxKind.TabIndex = 21;
            kryptonComboBoxKind.SelectedIndexChanged += kryptonComboBoxKind_SelectedIndexChanged;
            // 
            // kryptonLabelMin
            // 
            kryptonLabelMin.Location = new System.Drawing.Point(10, 19);
            kryptonLabelMin.Name = "kryptonLabelMin";
            kryptonLabelMin.Size = new System.Drawing.Size(34, 20);
            kryptonLabelMin.TabIndex = 22;
            kryptonLabelMin.Values.Text = "Min:";
            kryptonLabelMin.Visible = false;
            // 
            // kryptonLabelMax
            // 
            kryptonLabelMax.Location = new System.Drawing.Point(10, 53);
            kryptonLabelMax.Name = "kryptonLabelMax";
            kryptonLabelMax.Size = new System.Drawing.Size(36, 20);
            kryptonLabelMax.TabIndex = 23;
            kryptonLabelMax.Values.Text = "Max:";
            kryptonLabelMax.Visible = false;
            // 
            // kryptonGroupBoxPrice
            // 
            kryptonGroupBoxPrice.Location = new System.Drawing.Point(209, 181);
            kryptonGroupBoxPrice.Name = "kryptonGroupBoxPrice";
            // 
            // kryptonGroupBoxPrice.Panel
            // 
            kryptonGroupBoxPrice.Panel.Controls.Add(kryptonLabelMaxValue);
            kryptonGroupBoxPrice.Panel.Controls.Add(kryptonLabelMinValue);
            kryptonGroupBoxPrice.Panel.Controls.Add(kryptonLabelMin);
            kryptonGroupBoxPrice.Panel.Controls.Add(kryptonLabelMax);
            kryptonGroupBoxPrice.Size = new System.Drawing.Size(202, 105);
            kryptonGroupBoxPrice.StateCommon.Back.Color1 = System.Drawing.Color.Transparent;
            kryptonGroupBoxPrice.TabIndex = 24;
            kryptonGroupBoxPrice.Values.Heading = "PRICE Range";
            kryptonGroupBoxPrice.Visible = false;
            // 
            // kryptonLabelMaxValue
            // 
            kryptonLabelMaxValue.Location = new System.Drawing.Point(71, 53);
            kryptonLabelMaxValue.Name = "kryptonLabelMaxValue";
            kryptonLabelMaxValue.Size = new System.Drawing.Size(67, 20);
            kryptonLabelMaxValue.TabIndex = 25;
            kryptonLabelMaxValue.Values.Text = "Max Value";
            kryptonLabelMaxValue.Visible = false;
            // 
            // kryptonLabelMinValue
            // 
            kryptonLabelMinValue.Location = new System.Drawing.Point(71, 19);
            kryptonLabelMinValue.Name = "kryptonLabelMinValue";
            kryptonLabelMinValue.Size = new System.Drawing.Size(65, 20);
            kryptonLabelMinValue.TabIndex = 24;
            kryptonLabelMinValue.Values.Text = "Min Value";
            kryptonLabelMinValue.Visible = false;
            // 
            // kryptonLabelLanguage
            // 
            kryptonLabelLanguage.Location = new System.Drawing.Point(4, 224);
            kryptonLabelLanguage.Name = "kryptonLabelLanguage";
            kryptonLabelLanguage.Size = new System.Drawing.Size(67, 20);
            kryptonLabelLanguage.TabIndex = 25;
            kryptonLabelLanguage.Values.Text = "Language:";
            // 
            // kryptonComboBoxLanguage
            // 
            kryptonComboBoxLanguage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            kryptonComboBoxLanguage.DropDownWidth = 121;
            kryptonComboBoxLanguage.IntegralHeight = false;
            kryptonComboBoxLanguage.Location = new System.Drawing.Point(70, 224);
            kryptonComboBoxLanguage.Name = "kryptonComboBoxLanguage";
            kryptonComboBoxLanguage.Size = new System.Drawing.Size(121, 22);
            kryptonComboBoxLanguage.TabIndex = 26;
            // 
            // NormalizeColumnForm
            // 
            AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            ClientSize = new System.Drawing.Size(429, 384);
            Controls.Add(kryptonComboBoxLanguage);
            Controls.Add(kryptonLabelLanguage);
            Controls.Add(kryptonGroupBoxPrice);
            Controls.Add(kryptonComboBoxKind);
            Controls.Add(kryptonLabelKind);
            Controls.Add(kryptonButtonCancel);
            Controls.Add(kryptonButtonOK);
            Controls.Add(kryptonCheckBoxApply);
            Controls.Add(kryptonComboBoxDenoUnit);
            Controls.Add(kryptonLabelSlash);
            Controls.Add(kryptonComboBoxUnit);
            Controls.Add(kryptonLabelUnit);
            Controls.Add(kryptonDateTimePickerEBY);
            Controls.Add(kryptonTextBoxColumnName);
            Controls.Add(kryptonLabelEconomicBaseYear);
            Controls.Add(kryptonComboBoxCountry);
            Controls.Add(kryptonLabelCountry);
            Controls.Add(kryptonComboBoxDataType);
            Controls.Add(kryptonLabelDataType);
            Controls.Add(kryptonLabelColumnName);
            FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            Name = "NormalizeColumnForm";
            Text = "Normalize Column";
            ((System.ComponentModel.ISupportInitialize)kryptonComboBoxDataType).EndInit();
            ((System.ComponentModel.ISupportInitialize)kryptonComboBoxCountry).EndInit();
            ((System.ComponentModel.ISupportInitialize)kryptonComboBoxUnit).EndInit();
            ((System.ComponentModel.ISupportInitialize)kryptonComboBoxDenoUnit).EndInit();
            ((System.ComponentModel.ISupportInitialize)kryptonComboBoxKind).EndInit();
            ((System.ComponentModel.ISupportInitialize)kryptonGroupBoxPrice.Panel).EndInit();
            kryptonGroupBoxPrice.Panel.ResumeLayout(false);
            kryptonGroupBoxPrice.Panel.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)kryptonGroupBoxPrice).EndInit();
            kryptonGroupBoxPrice.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)kryptonComboBoxLanguage).EndInit();
            ResumeLayout(false);
            PerformLayout();
        }
        #endregion
    }
}
