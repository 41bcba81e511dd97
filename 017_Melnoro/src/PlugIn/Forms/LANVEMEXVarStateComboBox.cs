using System;
using System.ComponentModel;
using System.Drawing;
using System.Resources;
using System.Windows.Forms;

namespace Melnoro.PlugIn.Forms
{
	/// <summary>
	/// Provides a component that varies colors and text for each item in the combo box.
	/// </summary>
	public class LANVEMEXVarStateComboBox : System.Windows.Forms.ComboBox
	{

        #region Fields

        private IContainer components;		// Required designer variable.
		private System.Windows.Forms.ImageList imageList;

        #endregion

        #region Constructors

        /// <summary>
        ///				Constructor to create an instance of LANVEMEXVarStateComboBox.
        ///				Calls Windows Forms Designer provide method InitializeComponent()
        ///				to initialize the component
        ///				
        /// </summary>
        public LANVEMEXVarStateComboBox() 
		{
			InitializeComponent();
		}


        #endregion

        #region Methods


        /// <summary>
        ///		Method provided by base class ComboBox.
        ///		Is overridden in this class to provide custom drawing functionality
        ///		for the items in the ListBox
        /// </summary>
        /// <param name="e">Provides the Index of the item as well as the bounds
        /// and Graphics surface to draw on.</param>
        protected override void OnDrawItem(DrawItemEventArgs e)
		{


			base.OnDrawItem(e);

			if (e.Index == -1)
				return;

			// make sure not to over index the list when populating
			if (e.Index >= Items.Count)
				return;
            // The item index doubles as the image index, so only the first three items (input,
            // output, group) have icons; any other index falls back to image 0.
            int imgIndex = e.Index;
            if (imgIndex < 0 || imgIndex > 2)
                imgIndex = 0;
            // The text comes from the item's own index, not the clamped image index.
            string sRowText = Items[e.Index].ToString();
			// foreground brush used for text and highlight
			SolidBrush textBrush = new SolidBrush(e.ForeColor);	// text brush


			// line index marker drawn on existing text
			Rectangle rcLn = e.Bounds; // rect to draw line en at
			rcLn.X = e.Bounds.X + 2;
			// Centers the 16-pixel icon vertically in the row; with ItemHeight 14 this moves the
			// icon up by 1 pixel.
			rcLn.Y -= (16 - rcLn.Height) / 2;
			rcLn.Width = 16;
			rcLn.Height = 16;
			Rectangle rcText = e.Bounds; // rect to draw text in
			rcText.X = rcLn.Right + 2;

			// this takes care of drawing the default background nice and neat
			e.DrawBackground();
			// draw the left margin with the system colors to keep out with windows
			Rectangle rcLeft = e.Bounds;
			// The margin spans the icon plus its 2-pixel gaps, from the row's left edge to where
			// the text starts.
			rcLeft.Width = rcText.X - e.Bounds.X;
            e.Graphics.FillRectangle(new SolidBrush(BackColor), rcLeft);
                      
			// Draws the icon after the margin is filled, so the fill does not paint over it.
			imageList.Draw(e.Graphics, rcLn.X, rcLn.Y, rcLn.Width, rcLn.Height, imgIndex);

			// draw the text
            e.Graphics.DrawString(sRowText, e.Font, textBrush, rcText);
			// draw the focus rectangle over them if they have focus
			e.DrawFocusRectangle();

			
		}


		/// <summary>
		///				Clean up any resources being used.
		/// </summary>
		/// <param name="disposing"></param>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}


		#region Component Designer generated code

		/// <summary> 
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(LANVEMEXVarStateComboBox));
            this.imageList = new System.Windows.Forms.ImageList(this.components);
            this.SuspendLayout();
            // 
            // imageList
            // 
            this.imageList.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList.ImageStream")));
            this.imageList.TransparentColor = System.Drawing.Color.Transparent;
            this.imageList.Images.SetKeyName(0, "input");
            this.imageList.Images.SetKeyName(1, "output");
            this.imageList.Images.SetKeyName(2, "group");
            // 
            // LANVEMEXVarStateComboBox
            // 
            this.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
            this.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.ItemHeight = 14;
            this.Size = new System.Drawing.Size(121, 20);
            this.ResumeLayout(false);

        }
		#endregion

        #endregion

    }
}
