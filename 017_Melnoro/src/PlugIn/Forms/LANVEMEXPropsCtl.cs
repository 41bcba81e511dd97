/*
 * A WinForms user control that edits one variable-info record: it shows the record's type, state
 * and per-type properties, writes each user edit back into that record and raises VarInfoChanged
 * naming the item that changed. Assigning varInfo runs _refresh, which fills the controls while
 * _programmatic is set, so the change handlers ignore those loading writes, and enables only the
 * fields that suit the type. Type and state edits refresh again so the enabled fields follow the
 * new type. Bound edits are parsed per type; rejected text shows an error and is neither stored
 * nor announced. showAll hides or shows the lower panel and shrinks or grows the control by its
 * height.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using Melnoro.Util;
using Melnoro.CAD;

namespace Melnoro.PlugIn.Forms
{
  public partial class LANVEMEXPropsCtl : UserControl
  {
    public LANVEMEXPropsCtl()
    {
      InitializeComponent();
    }

    #region Properties

    /// <summary>
    /// The record is kept by reference and the handlers below edit it in place; assigning null
    /// disables and clears every property field.
    /// </summary>
    public LANVEMEXVarInfo varInfo  {
      get {
        return _varInfo; 
      } set { 
        _varInfo = value; 
        _refresh(); 
      } 
    }

    /// <summary>
    /// The getter reports the panel's Enabled flag. With the designer sizes (control 156, panel
    /// 132), hiding gives 156 - 132 = 24 and showing gives 24 + 132 = 156; the height guards mean a
    /// second hide at 24 or a second show at 156 changes nothing.
    /// </summary>
    public bool showAll {
      get {
        return morePanel.Enabled;
      } set {
        if (value == false) {
          morePanel.Enabled = false;
          morePanel.Visible = false;
          if (this.Height > moreHeight) {
            this.Height -= moreHeight;
          }
        } else {
          morePanel.Enabled = true;
          morePanel.Visible = true;
          if (this.Height < moreHeight) {
            this.Height += moreHeight;
          }
        }
      }
    }

    // gives you the size of morePanel
    //
    public int moreHeight {
      get {
        return morePanel.Height;
      }
    }

    #endregion

    #region Private

    /// <summary>
    /// Raising _programmatic first stops the Text and SelectedIndex writes below from reaching the
    /// handlers as user edits, which would otherwise write back into the record and raise events;
    /// it is cleared at the end.
    /// </summary>
    private void _refresh()
    {
      _programmatic = true;

      // With no record, the combos fall back to the NONE and GROUP entries and every text box is
      // disabled and emptied.
      if (_varInfo == null)
      {
        typeComboBox.Enabled = false;
        typeComboBox.SelectedIndex = (int) LANVEMEXType.NONE;
        stateComboBox.Enabled = false;
        stateComboBox.SelectedIndex = (int) LANVEMEXState.GROUP;

        unitsTextBox.Enabled = false;
        descTextBox.Enabled = false;
        ubTextBox.Enabled = false;
        lbTextBox.Enabled = false;
        enumValuesTextBox.Enabled = false;
        enumAliasesTextBox.Enabled = false;
        formatTextBox.Enabled = false;

        unitsTextBox.Text = @"";
        descTextBox.Text = @"";
        ubTextBox.Text = @"";
        lbTextBox.Text = @"";
        enumValuesTextBox.Text = @"";
        enumAliasesTextBox.Text = @"";
        formatTextBox.Text = @"";
      }
      else
      {
        typeComboBox.Enabled = true;
        // The cast relies on the combo items being listed in the same order as LANVEMEXType, with
        // "none" last. The same holds for stateComboBox and LANVEMEXState.
        typeComboBox.SelectedIndex = (int) _varInfo.type;
        stateComboBox.Enabled = true;
        stateComboBox.SelectedIndex = (int) _varInfo.state;

        // A type with no case here, such as NONE, leaves the text boxes with whatever enabled
        // state and text they already had.
        switch (_varInfo.type) {
          case LANVEMEXType.DOUBLE:
          case LANVEMEXType.INT:
          case LANVEMEXType.DOUBLE_ARRAY:
          case LANVEMEXType.INT_ARRAY:
            _setNumericProperty(_varInfo);
            break;
          case LANVEMEXType.STRING:
          case LANVEMEXType.STRING_ARRAY:
            _setStringProperty(_varInfo);
            break;
          case LANVEMEXType.BOOLEAN:
          case LANVEMEXType.BOOLEAN_ARRAY:
            _setBooleanProperty(_varInfo);
            break;
          case LANVEMEXType.FILE:
          case LANVEMEXType.FILE_ARRAY:
            _setFileProperty(_varInfo);
            break;
        }

      }

      _programmatic = false;
    }

    /// <summary>
    /// Numeric types use every field: units, description, both bounds, enum values and aliases, and
    /// format.
    /// </summary>
    private void _setNumericProperty(LANVEMEXVarInfo v)
    {
      unitsTextBox.Enabled = true;
      descTextBox.Enabled = true;
      ubTextBox.Enabled = true;
      lbTextBox.Enabled = true;
      enumValuesTextBox.Enabled = true;
      enumAliasesTextBox.Enabled = true;
      formatTextBox.Enabled = true;

      unitsTextBox.Text = v.units;
      descTextBox.Text = v.description;
      ubTextBox.Text = v.upperBound;
      lbTextBox.Text = v.lowerBound;
      enumValuesTextBox.Text = v.enumValues;
      enumAliasesTextBox.Text = v.enumAliases;
      formatTextBox.Text = v.format;
    }

    /// <summary>
    /// String types keep description and the enum lists; units, bounds and format are disabled and
    /// blanked.
    /// </summary>
    private void _setStringProperty(LANVEMEXVarInfo v)
    {
      unitsTextBox.Enabled = false;
      descTextBox.Enabled = true;
      ubTextBox.Enabled = false;
      lbTextBox.Enabled = false;
      enumValuesTextBox.Enabled = true;
      enumAliasesTextBox.Enabled = true;
      formatTextBox.Enabled = false;

      unitsTextBox.Text = @"";
      descTextBox.Text = v.description;
      ubTextBox.Text = @"";
      lbTextBox.Text = @"";
      enumValuesTextBox.Text = v.enumValues;
      enumAliasesTextBox.Text = v.enumAliases;
      formatTextBox.Text = @"";
    }

    /// <summary>
    /// Boolean types keep only the description; all other boxes are disabled and blanked.
    /// </summary>
    private void _setBooleanProperty(LANVEMEXVarInfo v)
    {
      unitsTextBox.Enabled = false;
      descTextBox.Enabled = true;
      ubTextBox.Enabled = false;
      lbTextBox.Enabled = false;
      enumValuesTextBox.Enabled = false;
      enumAliasesTextBox.Enabled = false;
      formatTextBox.Enabled = false;

      unitsTextBox.Text = @"";
      descTextBox.Text = v.description;
      ubTextBox.Text = @"";
      lbTextBox.Text = @"";
      enumValuesTextBox.Text = @"";
      enumAliasesTextBox.Text = @"";
      formatTextBox.Text = @"";
    }

    /// <summary>
    /// File types enable only the description, but still load the enum values and aliases into
    /// their disabled boxes.
    /// </summary>
    private void _setFileProperty(LANVEMEXVarInfo v)
    {
      unitsTextBox.Enabled = false;
      descTextBox.Enabled = true;
      ubTextBox.Enabled = false;
      lbTextBox.Enabled = false;
      enumValuesTextBox.Enabled = false;
      enumAliasesTextBox.Enabled = false;
      formatTextBox.Enabled = false;

      unitsTextBox.Text = @"";
      descTextBox.Text = v.description;
      ubTextBox.Text = @"";
      lbTextBox.Text = @"";
      enumValuesTextBox.Text = v.enumValues;
      enumAliasesTextBox.Text = v.enumAliases;
      formatTextBox.Text = @"";
    }

    #endregion

    #region Layout Management

    /// <summary>
    /// This method will resize the lower bound and upper
    /// bound textboxes when the entire control is resized.
    /// </summary>
    private void LANVEMEXMorePropertiesCtl_Resize(object sender, EventArgs e)
    {
      // Splits the description box's span between the two bound boxes with a two-pixel gap; e.g.
      // left 86, right 380 gives split 233, so the lower box spans 86 to 232 (width 146) and the
      // upper box 234 to 380 (width 146).
      int   lefte = descTextBox.Left;
      int   right = descTextBox.Right;
      int   split = (int) ((right + lefte) / 2.0);

      lbTextBox.Left    = lefte;
      lbTextBox.Width   = split - 1 - lbTextBox.Left;
      ubTextBox.Left    = split + 1;
      ubTextBox.Width   = right - ubTextBox.Left;
    }

    #endregion

    #region Events

    /// <summary>
    /// Raised once per accepted edit; the args carry the edited record itself, action CHANGE, and
    /// the item that changed.
    /// </summary>
    public event VarInfoEventHandler VarInfoChanged;

    /// <summary>
    /// Raise LANVEMEXVarInfoEventHandler.
    /// </summary>
    private void raiseEvent(LANVEMEXVarInfoItem item)
    {
      // Does nothing when no handler is attached; every caller updates the record before calling,
      // so listeners see the new value.
      if (VarInfoChanged != null) {
        var ea = new LANVEMEXVarInfoEventArgs();
        ea.varInfo  = _varInfo;
        ea.action   = LANVEMEXVarInfoAction.CHANGE;
        ea.item     = item;

        VarInfoChanged(this, ea);
      }
    }

    #endregion

    #region Event Handlers

    /// <summary>
    /// Ignores the loading writes made by _refresh; otherwise parses the chosen text into the
    /// record, announces it, then refreshes so the enabled fields match the new type.
    /// </summary>
    private void typeComboBox_SelectedIndexChanged(object sender, EventArgs e)
    {
      if (_programmatic) {
        return;
      }

      if (_varInfo != null)
      {
        _varInfo.type = LANVEMEXVarInfo.parseType(typeComboBox.Text);

        raiseEvent(LANVEMEXVarInfoItem.TYPE);

        _refresh();
      }
    }

    /// <summary>
    /// Same sequence as the type handler, for the state combo.
    /// </summary>
    private void stateComboBox_SelectedIndexChanged(object sender, EventArgs e)
    {
      if (_programmatic) {
        return;
      }

      if (_varInfo != null)
      {
        _varInfo.state = LANVEMEXVarInfo.parseState(stateComboBox.Text);

        raiseEvent(LANVEMEXVarInfoItem.STATE);

        _refresh();
      }
    }

    private void unitsTextBox_TextChanged(object sender, EventArgs e)
    {
      if (_programmatic) {
        return;
      }

      if (_varInfo != null)
      {
        // Stored as typed, with no checks, on every keystroke, and each keystroke raises its own
        // event.
        _varInfo.units = unitsTextBox.Text;

        raiseEvent(LANVEMEXVarInfoItem.UNITS);
      }
    }

    private void descTextBox_TextChanged(object sender, EventArgs e)
    {
      if (_programmatic) {
        return;
      }

      if (_varInfo != null)
      {
        _varInfo.description = descTextBox.Text;

        raiseEvent(LANVEMEXVarInfoItem.DESCRIPTION);
      }
    }

    private void lbTextBox_TextChanged(object sender, EventArgs e)
    {
      if (_programmatic) {
        return;
      }

      if (_varInfo != null)
      {
        // The invalid-bounds message is built before the branch with the entered text and the type
        // name, so each parse failure below can show it.
        PHXCADStrings strings     = new PHXCADStrings("CAD");
        string        eString     = Resources.PHXCADStrings.ERR_INVALID_BOUNDS;
        eString                   = strings.form(eString, lbTextBox.Text, _varInfo.typeString);
        
        // Clearing the box clears the bound and still raises the event, whatever the type.
        if (lbTextBox.Text == @"") {
          _varInfo.lowerBound     = @"";
        } else {
          // bounds can only be applied for numeric types
          //
          switch (_varInfo.type) {
            case LANVEMEXType.DOUBLE:
            case LANVEMEXType.DOUBLE_ARRAY:
              try {
                // The trial parse only validates; the stored value is the reparsed number written
                // back with ToString, so e.g. "1.50" is stored as "1.5".
                double.Parse(lbTextBox.Text);
              } catch (FormatException) {
                var ex = new LANVEMEXException(Resources.PHXCADStrings.ERR_GENERAL, eString);
                ex.show();
                return;
              }
              _varInfo.lowerBound   = double.Parse(lbTextBox.Text).ToString();
              break;
            case LANVEMEXType.INT:
            case LANVEMEXType.INT_ARRAY:
              // Integers also reject out-of-range input, e.g. "3000000000" raises
              // OverflowException; "007" is stored as "7".
              try {
                int.Parse(lbTextBox.Text);
              } catch (FormatException) {
                var ex = new LANVEMEXException(Resources.PHXCADStrings.ERR_GENERAL, eString);
                ex.show();
                return;
              } catch (OverflowException) {
                var ex = new LANVEMEXException(Resources.PHXCADStrings.ERR_GENERAL, eString);
                ex.show();
                return;
              }
              _varInfo.lowerBound   = int.Parse(lbTextBox.Text).ToString();
              break;
            // Non-numeric types show a not-supported message and return, so neither the bound nor
            // an event is written, though the box keeps the typed text.
            default:
            {
              eString               = Resources.PHXCADStrings.ERR_BOUNDS_NOT_SUPPORTED;
              eString               = strings.form(eString, _varInfo.typeString);
              var ex                = new LANVEMEXException(Resources.PHXCADStrings.ERR_GENERAL, eString);
              ex.show();
              return;
            }
          }
        }

        raiseEvent(LANVEMEXVarInfoItem.LOWER_BOUND);
      }
    }

    /// <summary>
    /// Follows the same rules as the lower-bound handler, writing upperBound and raising
    /// UPPER_BOUND.
    /// </summary>
    private void ubTextBox_TextChanged(object sender, EventArgs e)
    {
      if (_programmatic) {
        return;
      }

      if (_varInfo != null)
      {
        PHXCADStrings strings     = new PHXCADStrings("CAD");
        string        eString     = Resources.PHXCADStrings.ERR_INVALID_BOUNDS;
        eString                   = strings.form(eString, ubTextBox.Text, _varInfo.typeString);

        if (ubTextBox.Text == @"") {
          _varInfo.upperBound = @"";
        } else {
          switch (_varInfo.type) {
            case LANVEMEXType.DOUBLE:
            case LANVEMEXType.DOUBLE_ARRAY:
              try {
                double.Parse(ubTextBox.Text);
              } catch (FormatException) {
                var ex = new LANVEMEXException(Resources.PHXCADStrings.ERR_GENERAL, eString);
                ex.show();
                return;
              }
              _varInfo.upperBound   = double.Parse(ubTextBox.Text).ToString();
              break;
            case LANVEMEXType.INT:
            case LANVEMEXType.INT_ARRAY:
              try {
                int.Parse(ubTextBox.Text);
              } catch (FormatException) {
                var ex = new LANVEMEXException(Resources.PHXCADStrings.ERR_GENERAL, eString);
                ex.show();
                return;
              } catch (OverflowException) {
                var ex = new LANVEMEXException(Resources.PHXCADStrings.ERR_GENERAL, eString);
                ex.show();
                return;
              }
              _varInfo.upperBound   = int.Parse(ubTextBox.Text).ToString();
              break;
            default:
            {
              eString               = Resources.PHXCADStrings.ERR_BOUNDS_NOT_SUPPORTED;
              eString               = strings.form(eString, _varInfo.typeString);
              var ex                = new LANVEMEXException(Resources.PHXCADStrings.ERR_GENERAL, eString);
              ex.show();
              return;
            }
          }
        }

        raiseEvent(LANVEMEXVarInfoItem.UPPER_BOUND);
      }
    }

    private void enumValuesTextBox_TextChanged(object sender, EventArgs e)
    {
      if (_programmatic) {
        return;
      }

      if (_varInfo != null)
      {
        _varInfo.enumValues = enumValuesTextBox.Text;

        raiseEvent(LANVEMEXVarInfoItem.ENUM_VALUES);
      }
    }

    private void enumAliasesTextBox_TextChanged(object sender, EventArgs e)
    {
      if (_programmatic) {
        return;
      }

      if (_varInfo != null)
      {
        _varInfo.enumAliases = enumAliasesTextBox.Text;

        raiseEvent(LANVEMEXVarInfoItem.ENUM_ALIASES);
      }
    }

    private void formatTextBox_TextChanged(object sender, EventArgs e)
    {
      if (_programmatic) {
        return;
      }

      if (_varInfo != null)
      {
        _varInfo.format = formatTextBox.Text;

        raiseEvent(LANVEMEXVarInfoItem.FORMAT);
      }
    }

    #endregion

    #region Component Designer

    /// <summary>
    /// Disposes the designer container when it exists, then lets the base control release its child
    /// controls.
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
    /// The record being edited; the handlers write into it and pass it out through the event args.
    /// </summary>
    private LANVEMEXVarInfo    _varInfo;
    /// <summary>
    /// True only while _refresh is writing to the controls; every change handler checks it first
    /// and returns.
    /// </summary>
    public bool           _programmatic;

    private IContainer components = null;
    private TextBox unitsTextBox;
    private Label label3;
    private Label label1;
    private TextBox descTextBox;
    private Label label2;
    private TextBox lbTextBox;
    private Label label4;
    private TextBox enumValuesTextBox;
    private Label label5;
    private TextBox enumAliasesTextBox;
    private Label label6;
    private TextBox formatTextBox;
    private TextBox ubTextBox;
    private Button button1;

    /// <summary>
    /// Builds the layout; the item order of both combos must match the enum casts in _refresh, and
    /// morePanel sits under the type row at y = 24 with a height of 132, which is what moreHeight
    /// returns.
    /// </summary>
    private void InitializeComponent()
    {
      this.unitsTextBox = new System.Windows.Forms.TextBox();
      this.label3 = new System.Windows.Forms.Label();
      this.label1 = new System.Windows.Forms.Label();
      this.descTextBox = new System.Windows.Forms.TextBox();
      this.label2 = new System.Windows.Forms.Label();
      this.lbTextBox = new System.Windows.Forms.TextBox();
      this.label4 = new System.Windows.Forms.Label();
      this.enumValuesTextBox = new System.Windows.Forms.TextBox();
      this.label5 = new System.Windows.Forms.Label();
      this.enumAliasesTextBox = new System.Windows.Forms.TextBox();
      this.label6 = new System.Windows.Forms.Label();
      this.formatTextBox = new System.Windows.Forms.TextBox();
      this.ubTextBox = new System.Windows.Forms.TextBox();
      this.button1 = new System.Windows.Forms.Button();
      this.typeComboBox = new System.Windows.Forms.ComboBox();
      this.typeLabel = new System.Windows.Forms.Label();
      this.morePanel = new System.Windows.Forms.Panel();
      this.stateComboBox = new Melnoro.PlugIn.Forms.LANVEMEXVarStateComboBox();
      this.morePanel.SuspendLayout();
      this.SuspendLayout();
      // 
      // unitsTextBox
      // 
      this.unitsTextBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                  | System.Windows.Forms.AnchorStyles.Right)));
      this.unitsTextBox.Location = new System.Drawing.Point(86, 1);
      this.unitsTextBox.Margin = new System.Windows.Forms.Padding(1, 1, 3, 1);
      this.unitsTextBox.Name = "unitsTextBox";
      this.unitsTextBox.Size = new System.Drawing.Size(294, 20);
      this.unitsTextBox.TabIndex = 0;
      this.unitsTextBox.TextChanged += new System.EventHandler(this.unitsTextBox_TextChanged);
      // 
      // label3
      // 
      this.label3.Location = new System.Drawing.Point(3, 1);
      this.label3.Margin = new System.Windows.Forms.Padding(3, 1, 1, 1);
      this.label3.Name = "label3";
      this.label3.Size = new System.Drawing.Size(81, 16);
      this.label3.TabIndex = 5;
      this.label3.Text = "Units:";
      this.label3.TextAlign = System.Drawing.ContentAlignment.BottomRight;
      // 
      // label1
      // 
      this.label1.Location = new System.Drawing.Point(2, 23);
      this.label1.Margin = new System.Windows.Forms.Padding(3, 1, 1, 1);
      this.label1.Name = "label1";
      this.label1.Size = new System.Drawing.Size(82, 16);
      this.label1.TabIndex = 5;
      this.label1.Text = "Description:";
      this.label1.TextAlign = System.Drawing.ContentAlignment.BottomRight;
      // 
      // descTextBox
      // 
      this.descTextBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                  | System.Windows.Forms.AnchorStyles.Right)));
      this.descTextBox.Location = new System.Drawing.Point(86, 23);
      this.descTextBox.Margin = new System.Windows.Forms.Padding(1, 1, 3, 1);
      this.descTextBox.Name = "descTextBox";
      this.descTextBox.Size = new System.Drawing.Size(294, 20);
      this.descTextBox.TabIndex = 1;
      this.descTextBox.TextChanged += new System.EventHandler(this.descTextBox_TextChanged);
      // 
      // label2
      // 
      this.label2.Location = new System.Drawing.Point(2, 45);
      this.label2.Margin = new System.Windows.Forms.Padding(3, 1, 1, 1);
      this.label2.Name = "label2";
      this.label2.Size = new System.Drawing.Size(82, 16);
      this.label2.TabIndex = 5;
      this.label2.Text = "Bounds:";
      this.label2.TextAlign = System.Drawing.ContentAlignment.BottomRight;
      // 
      // lbTextBox
      // 
      this.lbTextBox.Location = new System.Drawing.Point(86, 45);
      this.lbTextBox.Margin = new System.Windows.Forms.Padding(1, 1, 3, 1);
      this.lbTextBox.Name = "lbTextBox";
      this.lbTextBox.Size = new System.Drawing.Size(118, 20);
      this.lbTextBox.TabIndex = 2;
      this.lbTextBox.TextChanged += new System.EventHandler(this.lbTextBox_TextChanged);
      // 
      // label4
      // 
      this.label4.Location = new System.Drawing.Point(3, 67);
      this.label4.Margin = new System.Windows.Forms.Padding(3, 1, 1, 1);
      this.label4.Name = "label4";
      this.label4.Size = new System.Drawing.Size(81, 16);
      this.label4.TabIndex = 5;
      this.label4.Text = "Enum Values:";
      this.label4.TextAlign = System.Drawing.ContentAlignment.BottomRight;
      // 
      // enumValuesTextBox
      // 
      this.enumValuesTextBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                  | System.Windows.Forms.AnchorStyles.Right)));
      this.enumValuesTextBox.Location = new System.Drawing.Point(86, 67);
      this.enumValuesTextBox.Margin = new System.Windows.Forms.Padding(1, 1, 3, 1);
      this.enumValuesTextBox.Name = "enumValuesTextBox";
      this.enumValuesTextBox.Size = new System.Drawing.Size(294, 20);
      this.enumValuesTextBox.TabIndex = 4;
      this.enumValuesTextBox.TextChanged += new System.EventHandler(this.enumValuesTextBox_TextChanged);
      // 
      // label5
      // 
      this.label5.Location = new System.Drawing.Point(3, 89);
      this.label5.Margin = new System.Windows.Forms.Padding(3, 1, 1, 1);
      this.label5.Name = "label5";
      this.label5.Size = new System.Drawing.Size(81, 16);
      this.label5.TabIndex = 5;
      this.label5.Text = "Enum Aliases:";
      this.label5.TextAlign = System.Drawing.ContentAlignment.BottomRight;
      // 
      // enumAliasesTextBox
      // 
      this.enumAliasesTextBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                  | System.Windows.Forms.AnchorStyles.Right)));
      this.enumAliasesTextBox.Location = new System.Drawing.Point(86, 89);
      this.enumAliasesTextBox.Margin = new System.Windows.Forms.Padding(1, 1, 3, 1);
      this.enumAliasesTextBox.Name = "enumAliasesTextBox";
      this.enumAliasesTextBox.Size = new System.Drawing.Size(294, 20);
      this.enumAliasesTextBox.TabIndex = 5;
      this.enumAliasesTextBox.TextChanged += new System.EventHandler(this.enumAliasesTextBox_TextChanged);
      // 
      // label6
      // 
      this.label6.Location = new System.Drawing.Point(3, 112);
      this.label6.Margin = new System.Windows.Forms.Padding(3, 1, 1, 1);
      this.label6.Name = "label6";
      this.label6.Size = new System.Drawing.Size(81, 16);
      this.label6.TabIndex = 5;
      this.label6.Text = "Format:";
      this.label6.TextAlign = System.Drawing.ContentAlignment.BottomRight;
      // 
      // formatTextBox
      // 
      this.formatTextBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                  | System.Windows.Forms.AnchorStyles.Right)));
      this.formatTextBox.Location = new System.Drawing.Point(86, 111);
      this.formatTextBox.Margin = new System.Windows.Forms.Padding(1);
      this.formatTextBox.Name = "formatTextBox";
      this.formatTextBox.Size = new System.Drawing.Size(240, 20);
      this.formatTextBox.TabIndex = 6;
      this.formatTextBox.TextChanged += new System.EventHandler(this.formatTextBox_TextChanged);
      // 
      // ubTextBox
      // 
      this.ubTextBox.Location = new System.Drawing.Point(258, 45);
      this.ubTextBox.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
      this.ubTextBox.Name = "ubTextBox";
      this.ubTextBox.Size = new System.Drawing.Size(122, 20);
      this.ubTextBox.TabIndex = 3;
      this.ubTextBox.TextChanged += new System.EventHandler(this.ubTextBox_TextChanged);
      // 
      // button1
      // 
      this.button1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
      this.button1.Location = new System.Drawing.Point(328, 111);
      this.button1.Margin = new System.Windows.Forms.Padding(1, 1, 3, 1);
      this.button1.Name = "button1";
      this.button1.Size = new System.Drawing.Size(53, 21);
      this.button1.TabIndex = 7;
      this.button1.Text = "Edit...";
      this.button1.UseVisualStyleBackColor = true;
      // 
      // typeComboBox
      // 
      this.typeComboBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                  | System.Windows.Forms.AnchorStyles.Right)));
      this.typeComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
      this.typeComboBox.FormattingEnabled = true;
      this.typeComboBox.Items.AddRange(new object[] {
            "double",
            "integer",
            "string",
            "boolean",
            "file",
            "double[]",
            "integer[]",
            "string[]",
            "boolean[]",
            "file[]",
            "none"});
      this.typeComboBox.Location = new System.Drawing.Point(87, 2);
      this.typeComboBox.Margin = new System.Windows.Forms.Padding(1, 3, 1, 1);
      this.typeComboBox.Name = "typeComboBox";
      this.typeComboBox.Size = new System.Drawing.Size(212, 21);
      this.typeComboBox.TabIndex = 8;
      this.typeComboBox.SelectedIndexChanged += new System.EventHandler(this.typeComboBox_SelectedIndexChanged);
      // 
      // typeLabel
      // 
      this.typeLabel.Location = new System.Drawing.Point(3, 4);
      this.typeLabel.Margin = new System.Windows.Forms.Padding(3, 0, 1, 0);
      this.typeLabel.Name = "typeLabel";
      this.typeLabel.Size = new System.Drawing.Size(82, 16);
      this.typeLabel.TabIndex = 9;
      this.typeLabel.Text = "Type:";
      this.typeLabel.TextAlign = System.Drawing.ContentAlignment.BottomRight;
      // 
      // morePanel
      // 
      this.morePanel.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
                  | System.Windows.Forms.AnchorStyles.Right)));
      this.morePanel.Controls.Add(this.unitsTextBox);
      this.morePanel.Controls.Add(this.label3);
      this.morePanel.Controls.Add(this.label1);
      this.morePanel.Controls.Add(this.descTextBox);
      this.morePanel.Controls.Add(this.label2);
      this.morePanel.Controls.Add(this.button1);
      this.morePanel.Controls.Add(this.lbTextBox);
      this.morePanel.Controls.Add(this.formatTextBox);
      this.morePanel.Controls.Add(this.ubTextBox);
      this.morePanel.Controls.Add(this.label6);
      this.morePanel.Controls.Add(this.label4);
      this.morePanel.Controls.Add(this.enumAliasesTextBox);
      this.morePanel.Controls.Add(this.enumValuesTextBox);
      this.morePanel.Controls.Add(this.label5);
      this.morePanel.Location = new System.Drawing.Point(1, 24);
      this.morePanel.Margin = new System.Windows.Forms.Padding(0);
      this.morePanel.Name = "morePanel";
      this.morePanel.Size = new System.Drawing.Size(380, 132);
      this.morePanel.TabIndex = 12;
      // 
      // stateComboBox
      // 
      this.stateComboBox.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
      this.stateComboBox.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
      this.stateComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
      this.stateComboBox.FormattingEnabled = true;
      this.stateComboBox.ItemHeight = 15;
      this.stateComboBox.Items.AddRange(new object[] {
            "input",
            "output",
            "group"});
      this.stateComboBox.Location = new System.Drawing.Point(301, 2);
      this.stateComboBox.Margin = new System.Windows.Forms.Padding(1, 3, 3, 3);
      this.stateComboBox.Name = "stateComboBox";
      this.stateComboBox.Size = new System.Drawing.Size(80, 21);
      this.stateComboBox.TabIndex = 11;
      this.stateComboBox.SelectedIndexChanged += new System.EventHandler(this.stateComboBox_SelectedIndexChanged);
      // 
      // LANVEMEXPropsCtl
      // 
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit;
      this.Controls.Add(this.morePanel);
      this.Controls.Add(this.stateComboBox);
      this.Controls.Add(this.typeComboBox);
      this.Controls.Add(this.typeLabel);
      this.Name = "LANVEMEXPropsCtl";
      this.Size = new System.Drawing.Size(381, 156);
      this.Tag = "133";
      this.Resize += new System.EventHandler(this.LANVEMEXMorePropertiesCtl_Resize);
      this.morePanel.ResumeLayout(false);
      this.morePanel.PerformLayout();
      this.ResumeLayout(false);

    }
    private ComboBox typeComboBox;
    private Label typeLabel;
    private LANVEMEXVarStateComboBox stateComboBox;
    /// <summary>
    /// Its Enabled flag is what showAll reports, and its Height is what showAll adds or removes.
    /// </summary>
    private Panel morePanel;

    #endregion
  }
}
