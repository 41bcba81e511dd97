/*
 * Lets a Windows Forms window live inside a ModelCenter plug-in frame. The first time the form is
 * shown, it installs a window hook and asks the host to create a frame sized to the form. It then
 * reparents itself into that frame, maximized, writes an icon file to the temp folder and hands
 * the frame that icon before showing it. The frame handle and icon path are kept in fields, so the
 * Visible override and Dispose can later show, hide or destroy that same frame and delete that
 * file.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.IO;

using ComponentPlugIn;
using ModelCenter;
using Melnoro.Util;

namespace Melnoro.PlugIn.Forms {
    /// <summary>
    /// Subclasses get the embedding by calling a host-taking constructor and letting the Shown
    /// event run the setup.
    /// </summary>
    public class LANVEMEXBaseForm : Form {

        #region Fields

        /// <summary>
        /// Created lazily on the first Shown event and released only when Dispose is called with
        /// disposing true.
        /// </summary>
        private LANVEMEXWindowsHook _hook;
        /// <summary>
        /// Set once embedding completes, so later Shown events skip frame creation.
        /// </summary>
        private Boolean _formSetUp;
        private Boolean _useFavorites;
        /// <summary>
        /// Path of the icon file handed to the frame; Dispose deletes it.
        /// </summary>
        private String _iconFile;

        private String favoritesTypeName;
        protected IPHXHost _host;
        /// <summary>
        /// Host frame handle; zero means no frame exists, and Dispose resets it to zero after
        /// destroying the frame.
        /// </summary>
        protected int _hwnd;
        private IComponentPlugIn _plugIn;
        private IContainer components;

        #endregion

        #region Constructors

        public LANVEMEXBaseForm() {
            InitializeComponent();
            _iconFile = String.Empty;
            favoritesTypeName = String.Empty;
        }

        public LANVEMEXBaseForm(IPHXHost host) : this() {
            _host = host;
        }

        public LANVEMEXBaseForm(IPHXHost host, IComponentPlugIn plugin) : this(host) {
            _plugIn = plugin;
        }

        ///<summary>
        ///Allow the GC to collect the unused window.
        ///</summary>
        ~LANVEMEXBaseForm() {
            // Passing false skips the hook and components, but still deletes the icon file and
            // destroys the host frame.
            Dispose(false);
        }

        private void LANVEMEXPlugInForm_Shown(object sender, EventArgs e) {
            // The hook is installed even when no host or plug-in was supplied and no embedding
            // happens.
            if (_hook == null) {
                // Create the hook.
                _hook = new LANVEMEXWindowsHook(this);
                _hook.Install();
            }

            // Embedding needs both a host and a plug-in, so a form built with the parameterless
            // constructor stays an ordinary top-level window.
            if (!_formSetUp && _host != null && _plugIn != null) {
                // Remove the form border style.
                FormBorderStyle = FormBorderStyle.None;

                // Calculate the desired dimensions for the created dialog.
                int borderWidth = 2 * SystemInformation.FrameBorderSize.Width;
                // The frame's requested size is the form size plus two borders and a caption: for
                // example, a 300x300 form with 4-pixel borders and a 23-pixel caption requests
                // 308x331.
                int borderHeight = 2 * SystemInformation.FrameBorderSize.Height + SystemInformation.CaptionHeight;

                // Create the dialog parented to ModelCenter's frame window.
                try {
                    // Using newer PlugInMetaData
                    _hwnd = createPlugInFrame2(
                        FavoritesTypeName,
                        Text,
                        "",
                        _plugIn,
                        _useFavorites,
                        Size.Width + borderWidth,
                        Size.Height + borderHeight,
                        MinimumSize.Width + borderWidth,
                        MinimumSize.Height + borderHeight
                    );
                } catch (MissingMethodException) {
                    // Trap missing method.  This occurs when using olrder PlugInMetaData.dll
                    _hwnd = createPlugInFrame(
                        FavoritesTypeName,
                        Text,
                        "",
                        _plugIn,
                        _useFavorites,
                        Size.Width + borderWidth,
                        Size.Height + borderHeight
                    );
                }


                // Reparent this form, to the new ModelCenter window
                Win32.SetParent(Handle, new IntPtr(_hwnd));

                // Maximizing inside the reparented frame makes the form fill the host window's
                // client area.
                WindowState = FormWindowState.Maximized;

                // Generate an icon file and set the icon in ModelCenter.
                if (Icon != null && ShowIcon) {
                    // Form has a favorite icon and it should be displayed.
                    if (!File.Exists(_iconFile)) {
                        // A name is generated only when none is set; a preset path is written as
                        // given.
                        if (String.IsNullOrEmpty(_iconFile)) {
                            // Create file name.
                            _iconFile = Path.GetTempPath() + GetType().FullName + ".ico";
                            // FileMode.Create would overwrite anyway, so this delete only matters
                            // if the create step differs.
                            if (File.Exists(_iconFile)) {
                                // Delete the file if it already exists.
                                File.Delete(_iconFile);
                            }
                        }
                        // Writes the form's own icon so the host can load it from disk by path.
                        using (FileStream fs = new FileStream(_iconFile, FileMode.Create, FileAccess.Write)) {
                            Icon.Save(fs);
                        }
                    }
                } else if (!File.Exists(_iconFile)) {
                    // Forms without an icon, or with ShowIcon off, share one fixed temp file name.
                    if (String.IsNullOrEmpty(_iconFile)) {
                        _iconFile = Path.GetTempPath() + "blank.ico";
                    }
                    Icon icon = Images.blank;
                    using (FileStream fs = new FileStream(_iconFile, FileMode.Create, FileAccess.Write)) {
                        icon.Save(fs);
                    }
                }
                // The frame is shown only after its icon is set, and only if a frame handle came
                // back.
                IModelCenter modelCenter = _host.nativeHost as IModelCenter;
                if (modelCenter != null && _hwnd != 0) {
                    modelCenter.setIconPlugInFrame(_hwnd, _iconFile);
                    modelCenter.showPlugInFrame(_hwnd);
                }

                _formSetUp = true;
            }
        }

        /// <summary>
        /// Forwards to the host with the two size arguments in the reverse of this method's
        /// parameter order.
        /// </summary>
        private int createPlugInFrame(
            string name,
            string title,
            string reserved,
            IComponentPlugIn plugIn,
            bool showFavorites,
            int defaultHeight,
            int defaultWidth
        ) {
            // Here, too, the size values are passed to the host in reverse parameter order.
            return (_host.nativeHost as IModelCenter).createPlugInFrame(
                name,
                title,
                reserved,
                plugIn,
                showFavorites,
                defaultWidth,
                defaultHeight
            );
        }

        /// <summary>
        /// Passes each size pair to the host in the reverse of this method's parameter order.
        /// </summary>
        private int createPlugInFrame2(
            string name,
            string title,
            string reserved,
            IComponentPlugIn plugIn,
            bool showFavorites,
            int defaultHeight,
            int defaultWidth,
            int minimumWidth,
            int minimumHeight
        ) {
            return (_host.nativeHost as IModelCenter).createPlugInFrame2(
                name,
                title,
                reserved,
                plugIn,
                showFavorites,
                defaultWidth,
                defaultHeight,
                minimumHeight,
                minimumWidth
            );
        }

        /// <summary>
        /// The member hides Form.Visible rather than overriding it, so it mirrors state to the host
        /// frame only when called through this type.
        /// </summary>
        public new Boolean Visible {
            get {
                return base.Visible;
            }
            set {
                base.Visible = value;
                // Before the frame exists, only the managed form's visibility changes.
                if (_hwnd != 0) {
                    IModelCenter modelCenter = _host.nativeHost as IModelCenter;
                    if (modelCenter != null) {
                        if (base.Visible) {
                            modelCenter.showPlugInFrame(_hwnd);
                        } else {
                            modelCenter.hidePlugInFrame(_hwnd);
                        }
                    }
                }
            }
        }

        [
        Browsable(false)
        ]
        public String FavoritesTypeName {
            get {
                // A null or empty value falls back to the runtime type's short name, which is then
                // cached.
                if (String.IsNullOrEmpty(favoritesTypeName)) {
                    favoritesTypeName = GetType().Name;
                }
                return favoritesTypeName;
            }
            set {
                favoritesTypeName = value;
            }
        }

        public Boolean UseFavorites {
            get {
                return _useFavorites;
            }
            set {
                _useFavorites = value;
            }
        }

        /// <summary>
        /// Each cleanup step sits in a finally block, so a failure in one step still lets the later
        /// steps run.
        /// </summary>
        protected override void Dispose(bool disposing) {
            try {
                if (disposing && _hook != null) {
                    _hook.Dispose();
                }
            } finally {
                _hook = null;

                try {
                    if (!String.IsNullOrEmpty(_iconFile)) {
                        File.Delete(_iconFile);
                    }
                } finally {
                    _iconFile = String.Empty;
                }

                // The frame is destroyed only while the host is still reachable, and the handle is
                // cleared even if destruction throws.
                if (_hwnd != 0 && _host != null && _host.nativeHost != null) {
                    try {
                        IModelCenter modelCenter = _host.nativeHost as IModelCenter;
                        if (modelCenter != null) {
                            modelCenter.destroyPlugInFrame(_hwnd);
                        }
                    } finally {
                        _hwnd = 0;
                    }
                }

                // The component container is released only on explicit disposal; the finalizer
                // path just drops the reference.
                if (disposing && (components != null)) {
                    components.Dispose();
                }
                components = null;
                base.Dispose(disposing);
            }
        }

        /// <summary>
        /// Registers the Shown handler that performs the whole embedding sequence.
        /// </summary>
        private void InitializeComponent() {
            SuspendLayout();
            // 
            // LANVEMEXBaseForm
            // 
            AutoScaleDimensions = new SizeF(8F, 16F);
            AutoScaleMode = AutoScaleMode.Font;
            ClientSize = new Size(292, 260);
            Name = "LANVEMEXBaseForm";
            StartPosition = FormStartPosition.CenterParent;
            Text = "LANVEMEXPlugInForm";
            Shown += new EventHandler(this.LANVEMEXPlugInForm_Shown);
            ResumeLayout(false);
        }

        #endregion Constructors
    }
}
