/*
 * A Label that acts as a selectable file-control item: it keeps a FILECONTROL_TYPE in Tag, pads
 * its text with leading spaces, takes a hover colour unless selected, and draws disabled text in
 * LightSteelBlue. The constructor's InitializeComponent hooks up the hover handlers.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Drawing.Drawing2D;

namespace GalvaNo
{
    public class FileLabel : Label
    {
        private bool _isSelected = false;

        /// <summary>
        /// Selection only stops hover colour changes; setting it does not repaint or change
        /// BackColor.
        /// </summary>
        public bool IsSelected
        {
            get { return _isSelected; }
            set { _isSelected = value; }
        }

        public FileLabel()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Trimming before adding six spaces keeps repeated calls from stacking the padding; null
        /// or empty text re-pads the current Text.
        /// </summary>
        public void SetFileControlType(Globals.FILECONTROL_TYPE fileControlType, string text)
        {
            this.Tag = fileControlType;
            if (string.IsNullOrEmpty(text))
            {
                this.Text = "      " + this.Text.Trim();
            }
            else
            {
                this.Text = "      " + text.Trim();
            }
        }

        /// <summary>
        /// A null Tag gives UNKNOWN; a Tag of any other type would throw on the cast.
        /// </summary>
        public Globals.FILECONTROL_TYPE GetFileControlType()
        {
            if (this.Tag == null)
            {
                return Globals.FILECONTROL_TYPE.UNKNOWN;
            }
            return (Globals.FILECONTROL_TYPE)this.Tag;
        }

        /// <summary>
        /// When disabled, the base text painting is replaced by a TextRenderer call, vertically
        /// centred with side padding.
        /// </summary>
        protected override void OnPaint(PaintEventArgs e)
        {
            if (!this.Enabled)
            {
                Color textColor = Color.LightSteelBlue;
                TextRenderer.DrawText(e.Graphics, this.Text.ToString(), this.Font, this.ClientRectangle, textColor, TextFormatFlags.VerticalCenter | TextFormatFlags.LeftAndRightPadding);
            }
            else
            {
                base.OnPaint(e);
            }
        }

        private void FileLabel_MouseEnter(object sender, EventArgs e)
        {
            if (_isSelected)
            {
                return;
            }
            this.BackColor = Globals.FileControlItemEnterColor;
        }

        private void FileLabel_MouseLeave(object sender, EventArgs e)
        {
            if (_isSelected)
            {
                return;
            }
            this.BackColor = Color.Transparent;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code
        private System.ComponentModel.IContainer components;
        private void InitializeComponent()
        {
            this.SuspendLayout();
            this.BackColor = Color.Transparent;
            this.Dock = DockStyle.Fill;
            this.Font = new Font("Microsoft Sans Serif", 9.75F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.ForeColor = System.Drawing.SystemColors.Window;

            base.TextAlign = ContentAlignment.MiddleLeft;

            this.MouseEnter += new EventHandler(FileLabel_MouseEnter);
            this.MouseLeave += new EventHandler(FileLabel_MouseLeave);

            this.ResumeLayout(false);
        }
        #endregion
    }
}
