using System;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using Melnoro.PlugIn.Forms;

namespace Melnoro.PlugIn.ComponentModel
{
    /// <summary>
    /// Provides a text box that enforces data binding through drag/drop operations.
    /// </summary>
    /// <remarks>Since BoundDropBox is a TextBox, it allows editing of its value.</remarks>
    public class BoundDropBox : TextBox
    {
        #region Fields

        /// <summary>
        /// Provides the drag-drop background color for a bound drop box.
        /// </summary>
        protected static readonly Color dragDropColor = LANVEMEXColor.Drop;

        /// <summary>
        /// Displays the drag-drop hints for a bound drop box.
        /// </summary>
        protected Font dragDropHintFont;

        /// <summary>
        /// Displays the data value for the drop box.
        /// </summary>
        protected Font regularFont;

        /// <summary>
        /// Hint text held in the base Text while there is no real value; the Text getter reports it
        /// as empty.
        /// </summary>
        private string nullValue;
        private bool acceptEquation;
        private PlugInDataSource dataSource;
        
        #endregion

        #region Construction

        /// <summary>
        /// Creates an instance of BoundDropBox.
        /// </summary>
        public BoundDropBox()
        {
            LoadDefaultProperties();
        }
        #endregion

        #region Properties

        /// <summary>
        /// Gets or sets a value indicating whether this drop box will combine drops with an operator.
        /// </summary>
        public bool AcceptEquation
        {
            get { return acceptEquation; }
            set { acceptEquation = value; }
        }

        /// <summary>
        /// Gets or sets the PlugInDataSource for this bound drop box.
        /// </summary>
        public PlugInDataSource DataSource
        {
            get { return dataSource; }
            set { dataSource = value; }
        }

        /// <summary>
        /// Gets or sets the ErrorProvider for this bound drop box.
        /// </summary>
        /// <remarks>The NullValue property will suppress error messages.  
        /// Be sure to use it if you set it.</remarks>
        public ErrorProvider ErrorProvider
        {
            get { return errorProvider; }
            set { errorProvider = value; }
        }
        private ErrorProvider errorProvider = new ErrorProvider();

        /// <summary>
        /// Gets or sets the Null value for this bound drop box.
        /// </summary>
        /// <remarks>The NullValue is an advertisement to drop values.
        /// It allows us to bind the control to a field while still
        /// emphasizing that the user needs to drop variables here.</remarks>
        public string NullValue
        {
            get { return nullValue; }
            set 
            {
                nullValue = value;
                // Writes straight to base.Text, so the hint shows at once even while the control
                // is empty.
                base.Text = value;
            }
        }

        /// <summary>
        /// Gets or sets the value for this bound drop box.
        /// </summary>
        /// <remarks>A value equal to the NullValue will show up as an empty string: string.Empty</remarks>
        public override string Text
        {
            get 
            {
                // Callers and bindings never see the hint: a value equal to NullValue reads back
                // as empty.
                if (base.Text == NullValue)
                     return string.Empty;
                return base.Text;
            }
            set 
            {
                // Null or empty is stored as the hint text, so the box never shows blank while a
                // NullValue is set.
                if (string.IsNullOrEmpty(value))
                {
                    base.Text = NullValue;
                    return;
                }
                base.Text = value;
            }
        }

        /// <summary>
        /// Gets or sets the Font for the hint advertisement.
        /// </summary>
        public Font HintFont
        {
            get { return dragDropHintFont; }
            set { dragDropHintFont = value; }
        }
        #endregion

        #region Operational Events

        private void ResetBackground()
        {
            this.BackColor = SystemColors.Window;
        }

        /// <summary>
        /// Overrides the OnDragDrop event to provide specialized behavior.
        /// </summary>
        /// <param name="e">The DragEventArgs.</param>
        protected override void OnDragDrop(System.Windows.Forms.DragEventArgs e)
        {
            ResetBackground();
            if (!e.Data.GetDataPresent(DataFormats.Text))
            {
                e.Effect = DragDropEffects.None; 
                return;
            }
            // Text here excludes the hint, so a box that only shows the hint takes the drop as its
            // first value.
            if (string.IsNullOrWhiteSpace(this.Text) || !AcceptEquation)
            {
                this.Text = e.Data.GetData(DataFormats.Text).ToString();
            }
            else
            {
                string v = Text.Trim();
                // The box is not blank at this point, so the trimmed value has at least one
                // character.
                char end = v[v.Length - 1];
                // We already have one item in the drop box.  
                // If the incoming item is a function, we must add a plus sign.
                if (end.Equals(')') || char.IsLetter(end))
                {
                    this.Text += " + " + e.Data.GetData(DataFormats.Text).ToString();
                }
                else
                {
                    this.Text += " " + e.Data.GetData(DataFormats.Text).ToString();
                }
            }
            // The text is set before the base event runs, so DragDrop handlers see the combined
            // value.
            base.OnDragDrop(e);
            this.Focus();
            // A drop does not move focus through the usual leave path, so validation is run
            // directly to update the error icon.
            this.ForceValidationSequence();
        }

        /// <summary>
        /// Overrides the OnDragOver event to provide specialized behavior.
        /// </summary>
        /// <param name="e">The DragEventArgs.</param>
        protected override void OnDragOver(System.Windows.Forms.DragEventArgs e)
        {
            if (!e.Data.GetDataPresent(DataFormats.Text))
            {
                e.Effect = DragDropEffects.None;
            }
            else
            {
                e.Effect = DragDropEffects.Copy;
                // Only text data highlights the box; OnDragDrop and OnDragLeave restore the window
                // color.
                this.BackColor = dragDropColor;
            }
            base.OnDragOver(e);
        }

        /// <summary>
        /// Overrides the OnDragLeave event to provide specialized behavior.
        /// </summary>
        /// <param name="e">The EventArgs.</param>
        protected override void OnDragLeave(EventArgs e)
        {
            ResetBackground();       
            base.OnDragLeave(e);
        }

        /// <summary>
        /// Overrides the OnTextChanged event to provide specialized behavior.
        /// </summary>
        /// <param name="e">The EventArgs.</param>
        protected override void OnTextChanged(EventArgs e)
        {
            if (string.IsNullOrEmpty(Text))
            {
                // Text excludes the hint, so the italic gray style shows whenever only the hint is
                // displayed.
                this.Font = dragDropHintFont;
                this.ForeColor = SystemColors.GrayText;
            }
            else
            {
                this.Font = regularFont;
                this.ForeColor = SystemColors.ControlText;
            }
            base.OnTextChanged(e);
        }

        /// <summary>
        /// A private method to handle changes in focus so the user can type immediately.
        /// </summary>
        private void OnBeginEdit()
        {
            // Selecting the whole hint lets the first keystroke replace it instead of adding to
            // it.
            if (base.Text == NullValue)
                this.SelectAll();
        }

        /// <summary>
        /// Overrides the OnEnter event.
        /// </summary>
        /// <param name="e">The EventArgs.</param>
        protected override void OnEnter(EventArgs e)
        {
            OnBeginEdit();
            base.OnEnter(e);
        }

        /// <summary>
        /// Overrides the OnClick event to provide specialized behavior.
        /// </summary>
        /// <param name="e">The EventArgs.</param>
        protected override void OnClick(EventArgs e)
        {
            OnBeginEdit();
            base.OnClick(e);
        }

        /// <summary>
        /// Overrides the OnLeave event to put back advertisement.
        /// </summary>
        /// <param name="e">The EventArgs.</param>
        protected override void OnLeave(EventArgs e)
        {
            base.OnLeave(e);
            // Checks base.Text because the overridden getter reports the hint as empty; an emptied
            // box gets the hint back.
            if (string.IsNullOrEmpty(base.Text))
                this.Text = NullValue;
        }

        /// <summary>
        /// Method to handle validation of bindings with error provider.
        /// </summary>
        /// <param name="e">The EventArgs.</param>
        protected override void OnValidated(EventArgs e)
        {
            base.OnValidated(e);

            // Skipped in the designer, where no data source is live.
            if (this.DesignMode)
            {
                return;
            }
            
            // no data source so no validation is required.
            if (this.DataSource == null)
            {
                return;
            }

            // not bound check.
            if (this.DataBindings.Count == 0)
            {
                return;
            }

            if (!this.DataSource.IsValid)
            {
                try
                {
                    // Asks the data source for the error on the first binding's field. If that
                    // lookup throws, the data source's overall Error is shown instead.
                    this.ErrorProvider.SetError(this, this.DataSource[this.DataBindings[0].BindingMemberInfo.BindingField]);
                }
                catch (Exception)
                {
                    // Fall back to the data source's overall error when the
                    // binding field cannot be looked up on the data source.
                    this.ErrorProvider.SetError(this, this.DataSource.Error);
                }
            }
            else
            {
                // no errors so we clear the error.
                this.ErrorProvider.SetError(this, string.Empty);
            }
        }

        #endregion

        #region Operations

        /// <summary>
        /// Performs Validation checks on the Text property of the BoundDropBox.
        /// </summary>
        public void ForceValidationSequence()
        {
            // Force validation checks so the validation events occur.
            this.OnValidating(new System.ComponentModel.CancelEventArgs()); 
            // Validated runs even when a Validating handler sets Cancel, because the cancel result
            // is not checked here.
            this.OnValidated(new EventArgs()); 
        }

        /// <summary>
        /// Loads default values for allow drop, drag drop hint fonts, and error provider properties.
        /// </summary>
        public void LoadDefaultProperties()
        {
            this.AllowDrop = true;
            // Built from the font in effect at construction. A later change to Font does not
            // update the hint or regular fonts, and OnTextChanged switches back to these saved
            // fonts.
            dragDropHintFont = new Font(Font, FontStyle.Italic);
            regularFont = Font;
            ErrorProvider.BlinkStyle = ErrorBlinkStyle.NeverBlink;
            // Icon placement is registered on the ErrorProvider in effect at construction. A
            // provider assigned later through the property does not get these settings.
            ErrorProvider.SetIconAlignment(this, ErrorIconAlignment.MiddleLeft); 
        }
        #endregion
    }

    /// <summary>
    /// Provides a column object for a LANVEMEXDropGrid object
    /// </summary>
    /// <remarks>This object is essentially an equation.  It therefore, accepts multiple drops</remarks>
    public class BoundDropGridEquationColumn : DataGridViewTextBoxColumn
    {
        #region Construction

        /// <summary>
        /// Creates an instance of BoundDropGridEquationColumn.
        /// </summary>
        public BoundDropGridEquationColumn()
        {
        }

        #endregion

        #region Properties

        /// <summary>
        /// Gets a value indicating that this column accepts equations.
        /// </summary>
        public bool AcceptsEquation
        {
            // Always true: this column type always accepts multiple drops joined into an equation.
            get { return true; }
        }
        #endregion

    }
}
