/*
 * A WinForms tile that shows one template's image, title, cloud marker and pin icon. A transparent
 * overlay sits on top of it and takes all mouse input. Left mouse-ups are counted by a 300 ms
 * timer, and when it elapses the count picks one of two paths: the single-click path selects the
 * tile and toggles the pin or acts on the template, while the double-click path opens the detail
 * dialog and presses its create button after a one-second background wait. Results leave through
 * the use-local, downloaded, pinned, flash and control-clicked events. Selection is shared through
 * Globals.CurrentlySelectedTemplateTitle, which several handlers compare with the template title.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Threading;
using System.Windows.Forms;
using TPDotNetDll.Templates;
using static TPDotNetDll.Utility;

namespace GalvaNo
{
    public class TemplateSummaryControl : UserControl
    {
        public delegate void TemplateUseLocalHandler(object sender, Globals.TemplateEventArgs e);
        public delegate void TemplateDownloadedHandler(object sender, Globals.TemplateEventArgs e);
        public delegate void TemplatePinnedHandler(object sender, Globals.TemplateEventArgs e);
        public delegate void TemplateFlashHandler(object sender, Globals.TemplateEventArgs e);
        public delegate void ControlClickedHandler(object sender, EventArgs e);

        public event TemplateUseLocalHandler templateUseLocalHandler;
        public event TemplateDownloadedHandler templateDownloadedHandler;
        public event TemplatePinnedHandler templatePinnedHandler;
        public event TemplateFlashHandler templateFlashHandler;
        public event ControlClickedHandler controlClicked;

        private ToolTip tooltip = new ToolTip();
        /// <summary>
        /// Docked to fill and brought to front in the constructor, so it receives the mouse events
        /// instead of the picture boxes beneath it; pin clicks must therefore be found by
        /// hit-testing the cursor position.
        /// </summary>
        private Globals.TransparentCtrl transparentControl = new Globals.TransparentCtrl();
        private TemplateDetailControl _templateDetailControl;
        /// <summary>
        /// Its work only sleeps, so its completion fires about one second after the double-click
        /// dialog is started, while that dialog is already showing.
        /// </summary>
        private AbortableBackgroundWorker _backgroundWorker;
        /// <summary>
        /// System.Timers.Timer raises Elapsed on a thread-pool thread, which is why the handler
        /// marshals its work back with Invoke.
        /// </summary>
        private System.Timers.Timer clickTimer;
        private int clickCounter;
        /// <summary>
        /// The last left mouse-up, handed on to the click handlers when the timer fires.
        /// </summary>
        private MouseEventArgs mouseEventArgs;
        private bool _isDoubleClick;
        private bool _pictureBoxPinClicked;
        private ITemplateContainer _templateContainer;

        public TemplateSummaryControl(Template obj, ITemplateContainer templateContainer)
        {
            _templateContainer = templateContainer;
            InitializeComponent();
            _isDoubleClick = false;
            _pictureBoxPinClicked = false;
            _backgroundWorker = new AbortableBackgroundWorker();
            _backgroundWorker.DoWork += _backgroundWorker_DoWork;
            _backgroundWorker.RunWorkerCompleted += _backgroundWorker_RunWorkerCompleted;

            clickCounter = 0;
            // Each mouse-up restarts this 300 ms timer, so clicks chain as long as each comes
            // within 300 ms of the previous one: ups at 0 and 200 ms fire the timer once at 500 ms
            // with a count of 2.
            clickTimer = new System.Timers.Timer(300);
            clickTimer.Elapsed += ClickTimer_Elapsed;

            template = obj;
            pictureBoxTemplateSummary.Image = obj.Image;
            labelTemplate.Text = obj.Title;
            labelTemplate.Font = new Font(SystemFonts.MenuFont.FontFamily, 9, FontStyle.Bold);
            labelTemplate.ForeColor = Color.DimGray;

            pictureBoxCloudTemplate.Image = Properties.Resources.cloudTemplate.ToBitmap();
            pictureBoxCloudTemplate.SizeMode = PictureBoxSizeMode.Zoom;

            if (template.Type == TemplateGlobals.TEMPLATE_TYPE.CLOUD_TEMPLATE)
            {
                pictureBoxCloudTemplate.Visible = true;
            }
            else
            {
                pictureBoxCloudTemplate.Visible = false;
            }

            // Pinned tiles always show a vertical pin, in colour only when selected and gray
            // otherwise; unpinned tiles show a horizontal pin, and only when they are the selected
            // one.
            if (template.IsPinned)
            {
                if (Globals.CurrentlySelectedTemplateTitle == template.Title)
                {
                    pictureBoxPin.Image = Properties.Resources.pinVertical;
                }
                else
                {
                    pictureBoxPin.Image = Properties.Resources.pinVerticalGray;
                }

                pictureBoxPin.Visible = true;
            }
            else
            {
                pictureBoxPin.Image = Properties.Resources.pinHorizontal;
                if (Globals.CurrentlySelectedTemplateTitle == template.Title)
                {
                    pictureBoxPin.Visible = true;
                }
                else
                {
                    pictureBoxPin.Visible = false;
                }
            }
            pictureBoxPin.SizeMode = PictureBoxSizeMode.CenterImage;


            TPDotNetDll.Utility.Image.AdjustPictureBoxSize(pictureBoxPin, -1f);

            // Added last and brought to front so it covers the whole table layout.
            transparentControl.Dock = DockStyle.Fill;
            transparentControl.MouseEnter += transparentControl_MouseEnterControl;
            transparentControl.MouseLeave += transparentControl_MouseLeaveControl;
            transparentControl.MouseUp += transparentControl_MouseUp;

            Controls.Add(transparentControl);
            transparentControl.BringToFront();
        }

        private void _backgroundWorker_DoWork(object sender, DoWorkEventArgs e)
        {
            Thread.Sleep(1000);
        }

        /// <summary>
        /// Runs on the UI thread, because RunWorkerAsync is called from inside Invoke. ShowDialog
        /// keeps pumping messages, so this fires while the detail dialog is still open and triggers
        /// its create button. It then reads the dialog's result, raises downloaded or use-local,
        /// and disposes the dialog and clears the field. If the tile was disposed in the meantime,
        /// it returns at once.
        /// </summary>
        private void _backgroundWorker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            if (IsDisposed) return;

            _templateDetailControl.BtnCreateClicked();
            if (_templateDetailControl.DialogResult == DialogResult.OK)
            {
                if (template.IsDownloaded)
                {
                    Globals.TemplateEventArgs eTemp = new Globals.TemplateEventArgs(template);
                    templateDownloadedHandler(this, eTemp);
                }
                else
                {
                    UseLocal();
                }
            }
            _templateDetailControl.Dispose();
            _templateDetailControl = null;
        }

        private void ClickTimer_Elapsed(object sender, System.Timers.ElapsedEventArgs e)
        {
            clickTimer.Stop();
            // Invoke is synchronous, so the counter reset below waits for this action to finish,
            // including a modal ShowDialog on the double-click path.
            Invoke(
                new Action(() =>
                {
                    // Category summaries and pinned templates that have a local path take the
                    // single-click path whatever the count, so double-clicking them acts like one
                    // click.
                    if (clickCounter == 1 || template.Type == TemplateGlobals.TEMPLATE_TYPE.CATEGORY_SUMMARY || (template.IsPinned && !string.IsNullOrEmpty(template.LocalPath)))
                    {
                        Globals.CurrentlySelectedTemplateTitle = template.Title;

                        if (controlClicked != null)
                        {
                            controlClicked(this, null);
                        }

                        // The position of the last mouse-up decides whether the pin or the
                        // template action handles the click; sender is passed as null.
                        if (_pictureBoxPinClicked)
                        {
                            pictureBoxPinMouseClick(null, mouseEventArgs);
                        }
                        else
                        {
                            pictureBoxTemplateMouseClick(null, mouseEventArgs);
                        }

                        _isDoubleClick = false;
                    }
                    else if (clickCounter > 1)
                    {
                        _isDoubleClick = true;
                        _templateDetailControl = new TemplateDetailControl(template, _templateContainer);
                        _templateDetailControl.IsDoubleClick = _isDoubleClick;

                        _backgroundWorker.RunWorkerAsync();
                        _templateDetailControl.ShowDialog();
                    }
                }));
            clickCounter = 0;
        }

        private void transparentControl_MouseUp(object sender, MouseEventArgs e)
        {
            // Only the left button counts; other buttons neither count nor restart the timer.
            if (e.Button == MouseButtons.Left)
            {
                mouseEventArgs = e;
                clickTimer.Stop();
                clickCounter++;
                clickTimer.Start();
                // The cursor is converted into the pin box's client coordinates, because the
                // overlay, not the pin, received the event.
                if (pictureBoxPin.ClientRectangle.Contains(pictureBoxPin.PointToClient(Cursor.Position)))
                {
                    _pictureBoxPinClicked = true;
                }
                else
                {
                    _pictureBoxPinClicked = false;
                }
            }
        }

        private void transparentControl_MouseLeaveControl(object sender, EventArgs e)
        {
            // The selected tile keeps its highlight and pin on leave; other tiles fall back to a
            // gray pin if pinned or a hidden pin if not, and lose their tooltip and background
            // colour.
            if (template != null && Globals.CurrentlySelectedTemplateTitle == template.Title)
            {
                return;
            }
            if (template.IsPinned)
            {
                pictureBoxPin.Image = Properties.Resources.pinVerticalGray;
                pictureBoxPin.Visible = true;
            }
            else
            {
                pictureBoxPin.Visible = false;
            }
            tooltip.RemoveAll();
            BackColor = Color.Transparent;
        }

        /// <summary>
        /// Highlights the tile unless it is selected, switches to the coloured pin icon, and shows
        /// the pin for every type except category summaries.
        /// </summary>
        private void transparentControl_MouseEnterControl(object sender, EventArgs e)
        {
            if (Globals.CurrentlySelectedTemplateTitle != template.Title)
            {
                BackColor = Globals.TemplateMouseEnterColor;
            }
            ChangePinPicture();
            if (template.Type != TemplateGlobals.TEMPLATE_TYPE.CATEGORY_SUMMARY)
            {
                pictureBoxPin.Visible = true;
            }
        }

        /// <summary>
        /// Category summaries go straight to use-local. Pinned templates get their last-used time
        /// stamped, then use the local copy if a local path is set and open the detail dialog
        /// otherwise. Unpinned templates always open the dialog.
        /// </summary>
        private void pictureBoxTemplateMouseClick(object sender, MouseEventArgs e)
        {
            if (e.Button == MouseButtons.Left)
            {
                if (template.Type == TemplateGlobals.TEMPLATE_TYPE.CATEGORY_SUMMARY)
                {
                    UseLocal();
                    return;
                }

                if (template.IsPinned) { template.LastUsedTime = DateTime.Now; }

                if (template.IsPinned)
                {
                    if (string.IsNullOrEmpty(template.LocalPath))
                    {
                        ShowTemplateDetail();
                    }
                    else
                    {
                        UseLocal();
                    }
                }
                else
                {
                    ShowTemplateDetail();
                }
            }
        }

        private void UseLocal()
        {
            // Raised only when a handler is subscribed; otherwise the call does nothing.
            if (templateUseLocalHandler != null)
            {
                Globals.TemplateEventArgs e = new Globals.TemplateEventArgs(template);
                templateUseLocalHandler(this, e);
            }
        }

        /// <summary>
        /// On OK the tile takes the dialog's Template, which replaces the stored one, then raises
        /// downloaded if it is downloaded or use-local otherwise.
        /// </summary>
        private void ShowTemplateDetail()
        {
            if (template == null)
            {
                return;
            }
            TemplateDetailControl form = new TemplateDetailControl(template, _templateContainer);
            if (form.ShowDialog() == DialogResult.OK)
            {
                template = form.Template;
                if (template.IsDownloaded)
                {
                    Globals.TemplateEventArgs eTemp =
                        new Globals.TemplateEventArgs(template);
                    templateDownloadedHandler(this, eTemp);
                }
                else
                {
                    UseLocal();
                }
            }
        }

        /// <summary>
        /// Flips the pin state, refreshes the icon, and stores the new state through Globals before
        /// raising the pinned and flash events with the same arguments.
        /// </summary>
        private void pictureBoxPinMouseClick(object sender, MouseEventArgs e)
        {
            template.IsPinned = !template.IsPinned;
            ChangePinPicture();

            Globals.UpdatePinnedTemplateInRegistry(template);

            Globals.TemplateEventArgs eTemp =
                new Globals.TemplateEventArgs(template);
            templatePinnedHandler(this, eTemp);

            // This is needed to highlight the new template
            templateFlashHandler(this, eTemp);
        }

        /// <summary>
        /// Blocks the UI thread for half a second, then shows the title 10 px right of and 20 px
        /// below the cursor within the summary image.
        /// </summary>
        private void MouseHoverControl(object sender, EventArgs e)
        {
            Thread.Sleep(500);
            Point point = pictureBoxTemplateSummary.PointToClient(Cursor.Position);
            tooltip.Show(template.Title, pictureBoxTemplateSummary, point.X + 10, point.Y + 20);
        }

        /// <summary>
        /// Always picks the coloured vertical icon for pinned templates, never the gray one.
        /// </summary>
        private void ChangePinPicture()
        {
            if (template.IsPinned)
            {
                pictureBoxPin.Image = Properties.Resources.pinVertical;
            }
            else
            {
                pictureBoxPin.Image = Properties.Resources.pinHorizontal;
            }

            TPDotNetDll.Utility.Image.AdjustPictureBoxSize(pictureBoxPin, -1f);
        }

        /// <summary>
        /// Read from the label, which the constructor fills from the template title.
        /// </summary>
        public string GetTemplateTitle()
        {
            return labelTemplate.Text;
        }

        public bool GetTemplateIsCloud()
        {
            return pictureBoxCloudTemplate.Visible;
        }

        /// <summary>
        /// Derived from the pin icon, not from the template: a hidden pin gives false, and a
        /// visible pin gives true only if its image matches either vertical pin resource.
        /// </summary>
        public bool GetTemplateIsPinned()
        {
            if (pictureBoxPin.Visible)
            {
                if (TPDotNetDll.Utility.Image.CompareImage(pictureBoxPin.Image, Properties.Resources.pinVertical) ||
                    TPDotNetDll.Utility.Image.CompareImage(pictureBoxPin.Image, Properties.Resources.pinVerticalGray))
                {
                    return true;
                }
            }
            return false;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Two columns (fill width plus 32 px) and three rows (fill height plus two 24 px rows).
        /// The image panel spans both columns of row 0, the label spans rows 1–2 in column 0, and
        /// the cloud and pin icons sit in column 1 of rows 1 and 2.
        /// </summary>
        private void InitializeComponent()
        {
            this.tableLayoutPanelTemplate = new System.Windows.Forms.TableLayoutPanel();
            this.labelTemplate = new System.Windows.Forms.Label();
            this.panelPictureBox = new System.Windows.Forms.Panel();
            this.pictureBoxTemplateSummary = new System.Windows.Forms.PictureBox();
            this.pictureBoxPin = new System.Windows.Forms.PictureBox();
            this.pictureBoxCloudTemplate = new System.Windows.Forms.PictureBox();
            this.tableLayoutPanelTemplate.SuspendLayout();
            this.panelPictureBox.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxTemplateSummary)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxPin)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxCloudTemplate)).BeginInit();
            this.SuspendLayout();
            // 
            // tableLayoutPanelTemplate
            // 
            this.tableLayoutPanelTemplate.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.tableLayoutPanelTemplate.BackColor = System.Drawing.Color.Transparent;
            this.tableLayoutPanelTemplate.ColumnCount = 2;
            this.tableLayoutPanelTemplate.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanelTemplate.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 32F));
            this.tableLayoutPanelTemplate.Controls.Add(this.labelTemplate, 0, 1);
            this.tableLayoutPanelTemplate.Controls.Add(this.panelPictureBox, 0, 0);
            this.tableLayoutPanelTemplate.Controls.Add(this.pictureBoxPin, 1, 2);
            this.tableLayoutPanelTemplate.Controls.Add(this.pictureBoxCloudTemplate, 1, 1);
            this.tableLayoutPanelTemplate.Location = new System.Drawing.Point(9, 13);
            this.tableLayoutPanelTemplate.Margin = new System.Windows.Forms.Padding(0);
            this.tableLayoutPanelTemplate.Name = "tableLayoutPanelTemplate";
            this.tableLayoutPanelTemplate.RowCount = 3;
            this.tableLayoutPanelTemplate.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.tableLayoutPanelTemplate.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24F));
            this.tableLayoutPanelTemplate.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24F));
            this.tableLayoutPanelTemplate.Size = new System.Drawing.Size(164, 241);
            this.tableLayoutPanelTemplate.TabIndex = 3;
            // 
            // labelTemplate
            // 
            this.labelTemplate.AutoEllipsis = true;
            this.labelTemplate.AutoSize = true;
            this.labelTemplate.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelTemplate.Location = new System.Drawing.Point(0, 193);
            this.labelTemplate.Margin = new System.Windows.Forms.Padding(0);
            this.labelTemplate.Name = "labelTemplate";
            this.tableLayoutPanelTemplate.SetRowSpan(this.labelTemplate, 2);
            this.labelTemplate.Size = new System.Drawing.Size(132, 48);
            this.labelTemplate.TabIndex = 1;
            this.labelTemplate.Text = "labelTemplateName";
            this.labelTemplate.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // panelPictureBox
            // 
            this.panelPictureBox.BackColor = System.Drawing.Color.White;
            this.panelPictureBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.tableLayoutPanelTemplate.SetColumnSpan(this.panelPictureBox, 2);
            this.panelPictureBox.Controls.Add(this.pictureBoxTemplateSummary);
            this.panelPictureBox.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panelPictureBox.Location = new System.Drawing.Point(3, 3);
            this.panelPictureBox.Name = "panelPictureBox";
            this.panelPictureBox.Size = new System.Drawing.Size(158, 187);
            this.panelPictureBox.TabIndex = 3;
            // 
            // pictureBoxTemplateSummary
            // 
            this.pictureBoxTemplateSummary.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.pictureBoxTemplateSummary.Location = new System.Drawing.Point(10, 9);
            this.pictureBoxTemplateSummary.Margin = new System.Windows.Forms.Padding(0);
            this.pictureBoxTemplateSummary.Name = "pictureBoxTemplateSummary";
            this.pictureBoxTemplateSummary.Size = new System.Drawing.Size(136, 165);
            this.pictureBoxTemplateSummary.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pictureBoxTemplateSummary.TabIndex = 0;
            this.pictureBoxTemplateSummary.TabStop = false;
            // 
            // pictureBoxPin
            // 
            this.pictureBoxPin.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pictureBoxPin.Location = new System.Drawing.Point(132, 217);
            this.pictureBoxPin.Margin = new System.Windows.Forms.Padding(0);
            this.pictureBoxPin.Name = "pictureBoxPin";
            this.pictureBoxPin.Size = new System.Drawing.Size(32, 24);
            this.pictureBoxPin.TabIndex = 2;
            this.pictureBoxPin.TabStop = false;
            // 
            // pictureBoxCloudTemplate
            // 
            this.pictureBoxCloudTemplate.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pictureBoxCloudTemplate.Location = new System.Drawing.Point(135, 196);
            this.pictureBoxCloudTemplate.Name = "pictureBoxCloudTemplate";
            this.pictureBoxCloudTemplate.Size = new System.Drawing.Size(26, 18);
            this.pictureBoxCloudTemplate.TabIndex = 4;
            this.pictureBoxCloudTemplate.TabStop = false;
            // 
            // TemplateSummaryControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.Transparent;
            this.Controls.Add(this.tableLayoutPanelTemplate);
            this.Name = "TemplateSummaryControl";
            this.Size = new System.Drawing.Size(182, 266);
            this.tableLayoutPanelTemplate.ResumeLayout(false);
            this.tableLayoutPanelTemplate.PerformLayout();
            this.panelPictureBox.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxTemplateSummary)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxPin)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBoxCloudTemplate)).EndInit();
            this.ResumeLayout(false);

        }

        /// <summary>
        /// Current template, which a confirmed detail dialog may replace.
        /// </summary>
        public Template Template => template;
        private Template template;
        private IContainer components;
        private TableLayoutPanel tableLayoutPanelTemplate;
        private Label labelTemplate;
        private PictureBox pictureBoxTemplateSummary;
        private PictureBox pictureBoxPin;
        private Panel panelPictureBox;
        private PictureBox pictureBoxCloudTemplate;
    }
}
