/*
 * Hosts one of three child screens in a single fill-docked panel and is the COM-visible entry
 * point for the host. The host hands over native pointers, product data and project state through
 * the Set methods, then picks a screen with SetStartingControl or SwitchControls. Children are
 * created once, cached in fields and reused on later switches, and are disposed only when
 * DotNetMessage raises disposeResource. Enter and Esc keys go to whichever control sits first in
 * the panel, and native bitmaps from AddCOTreeIcon are converted and padded before being added to
 * a shared image list.
 */
using System;
using System.Text;
using System.Windows.Forms;
using System.Reflection;
using System.Drawing;
using Microsoft.Win32;
using System.Runtime.InteropServices;
using TPDotNetDll.Templates;

namespace GalvaNo
{	
	#region MasterControl Class

	/// <summary>
	/// COM class with no generated class interface, so callers reach it only through
	/// ICSSExplorerInterface; the register functions below add the extra registry entries.
	/// </summary>
	[ProgId("GalvaNo.MasterControl.16.4")]
	[ClassInterface(ClassInterfaceType.None)]
	public class MasterControl : UserControl, ICSSExplorerInterface
	{
		/// <summary>
		/// Cached child screens; panel Clear only detaches them, so they keep their state between
		/// switches until disposeResource disposes them.
		/// </summary>
		private FileMasterControl _fileMasterControl;
		private StartMasterControl _startMasterControl;
		private CheckForUpdatesControl _checkForUpdatesControl;
		/// <summary>
		/// Set by the Invalidated event and read and reset by the Paint handler, which uses it to
		/// spot a paint that no invalidation preceded.
		/// </summary>
		private bool _isInvalidated;
		private bool _isPainted;

		#region ICSSExplorerInterface Implementation

		public void SetAdapterDllPtr(IntPtr adapterDllPtr)
		{
			DotNetMessage.AdapterDllPtr = adapterDllPtr;
		}
		
		public void SetResourceDllPtr(IntPtr resourceDllPtr)
		{
			Globals.ResourceDllPtr = resourceDllPtr;
		}

		/// <summary>
		/// Matches the name case-insensitively against the three child type names, so
		/// "startmastercontrol" selects StartMasterControl. An unmatched name leaves controlType
		/// null and nothing changes. The file screen opens in OPEN mode and the others in UNKNOWN.
		/// Any exception, including the one from a null name, is shown in a message box instead of
		/// reaching the COM caller.
		/// </summary>
		public void SetStartingControl(string controlName)
		{
			try
			{
				System.Type controlType = null;

				string ctrl = controlName.ToLower();

				if (ctrl == typeof(FileMasterControl).Name.ToLower())
				{
					controlType = typeof(FileMasterControl);
				}
				else if (ctrl == typeof(StartMasterControl).Name.ToLower())
				{
					controlType = typeof(StartMasterControl);
				}
				else if (ctrl == typeof(CheckForUpdatesControl).Name.ToLower())
				{
					controlType = typeof(CheckForUpdatesControl);
				}

				if (controlType == typeof(FileMasterControl))
				{
					SwitchControls(controlType, Globals.FILECONTROL_TYPE.OPEN);
				}
				else if (controlType == typeof(StartMasterControl))
				{
					SwitchControls(controlType, Globals.FILECONTROL_TYPE.UNKNOWN);
				}
				else if (controlType == typeof(CheckForUpdatesControl))
				{
					SwitchControls(controlType, Globals.FILECONTROL_TYPE.UNKNOWN);
				}
            }
			catch (Exception ex)
			{
				MessageBox.Show(ex.Message, "Error");
			}
		}

		/// <summary>
		/// Stores the icon under defName with three extra pixel columns on the left, so a 16x16
		/// icon becomes 19x16 with the original drawn from x = 3 and the first three columns left
		/// undrawn.
		/// </summary>
		public void AddCOTreeIcon(string defName, IntPtr hBitmap)
		{			
			Bitmap bitmap = GetBitmapFromHBitmap(hBitmap);
			Bitmap destBitmap = new Bitmap(bitmap.Width + 3, bitmap.Height);			
			Rectangle srcRegion = new Rectangle(0, 0, bitmap.Width, bitmap.Height);
			Rectangle destRegion = new Rectangle(3, 0, bitmap.Width, bitmap.Height);
			CopyRegionIntoImage(bitmap, srcRegion, ref destBitmap, destRegion);
			Globals.coTreeImageList.Images.Add(defName, destBitmap);
		}

		public void SetAllowDBConnections(bool allow)
		{
			Globals.AllowDBConnections = allow;
		}

		public static void CopyRegionIntoImage(Bitmap srcBitmap, Rectangle srcRegion, ref Bitmap destBitmap, Rectangle destRegion)
		{
			using (Graphics grD = Graphics.FromImage(destBitmap))
			{
				grD.DrawImage(srcBitmap, destRegion, srcRegion, GraphicsUnit.Pixel);
			}
		}

		/// <summary>
		/// Bitmap.FromHbitmap drops the alpha channel. When the image is 32-bit and has at least
		/// one partly transparent pixel, the locked pixel memory is rewrapped as Format32bppArgb.
		/// It is then copied with new Bitmap before UnlockBits, because the wrapper only points
		/// into the locked buffer.
		/// </summary>
		private static Bitmap GetBitmapFromHBitmap(IntPtr nativeHBitmap)
		{
			Bitmap bmp = Bitmap.FromHbitmap(nativeHBitmap);
			
			if (Image.GetPixelFormatSize(bmp.PixelFormat) < 32)
				return bmp;
			
			// Retrieve bitmap data
			System.Drawing.Imaging.BitmapData bmpData;

			if (!IsAlphaBitmap(bmp, out bmpData))
				return bmp;

			bmpData = bmp.LockBits(new Rectangle(0, 0, bmp.Width, bmp.Height), System.Drawing.Imaging.ImageLockMode.ReadOnly, bmp.PixelFormat);
			try
			{
				using (Bitmap alphaBitmap = GetlAlphaBitmapFromBitmapData(bmpData))
				{
					return new Bitmap(alphaBitmap);
				}
			}
			finally
			{
				bmp.UnlockBits(bmpData);
			}
		}

		private static Bitmap GetlAlphaBitmapFromBitmapData(System.Drawing.Imaging.BitmapData bmpData)
		{
			return new Bitmap(bmpData.Width, bmpData.Height, bmpData.Stride, System.Drawing.Imaging.PixelFormat.Format32bppArgb, bmpData.Scan0);
		}

		/// <summary>
		/// Reads each pixel as a 32-bit value at offset Stride*y + 4*x and returns true at the
		/// first alpha strictly between 0 and 255. An image whose alphas are all 0 or all 255
		/// returns false. The bits are unlocked before returning, so callers must lock again before
		/// using the data.
		/// </summary>
		private static bool IsAlphaBitmap(Bitmap bmp, out System.Drawing.Imaging.BitmapData bmpData)
		{
			Rectangle r = new Rectangle(0, 0, bmp.Width, bmp.Height);
			bmpData = bmp.LockBits(r, System.Drawing.Imaging.ImageLockMode.ReadOnly, bmp.PixelFormat);
			try
			{
				for (int y = 0; y <= (bmpData.Height - 1); y++)
				{
					for (int x = 0; x <= (bmpData.Width - 1); x++)
					{
						Color c = Color.FromArgb(Marshal.ReadInt32(bmpData.Scan0, (((bmpData.Stride * y) + (4 * x)))));
						//This if statement tests for pixels which are partially transparent.
						if (c.A > 0 & c.A < 255)
						{
							return true;
						}
					}
				}
			}
			finally
			{
				bmp.UnlockBits(bmpData);
			}
			return false;
		}
		#endregion ICSSExplorerInterface Members

		#region Public Methods

		/// <summary>
		/// Updates the shared project state first, then refreshes the enabled state of the file
		/// screen's controls, but only while that screen is the one shown.
		/// </summary>
		public void SetProjectState(string projectStateString)
		{
			Globals.SetProjectState(projectStateString);

			if (GetFileMasterControl() != null)
				GetFileMasterControl().EnableDisableControls();
        }

        public void SetProductName(string productName)
        {
            Globals.ProductName = productName;
        }

        public void SetProductVersion(string productVersion)
        {
            Globals.ProductVersion = productVersion;
        }

        /// <summary>
        /// Forwards the key to the first panel child, matched by exact type; any other child type,
        /// such as CheckForUpdatesControl, ignores it.
        /// </summary>
        public void EnterKeyPressed()
		{   
			if (this.panelMasterControl.Controls.Count > 0)
			{
				Control control = this.panelMasterControl.Controls[0];

				if (control.GetType() == typeof (NewMasterControl))
				{
					((NewMasterControl)control).EnterKeyPressed();
				}				
				else if (control.GetType() == typeof (FileMasterControl))				
				{
					((FileMasterControl)control).EnterKeyPressed();
				}
				else if (control.GetType() == typeof (StartMasterControl))				
				{
					((StartMasterControl)control).EnterKeyPressed();
				}				
			}
		}

		public void EscKeyPressed()
		{
			if (this.panelMasterControl.Controls.Count > 0)
			{
				Control control = this.panelMasterControl.Controls[0];

				if (control.GetType() == typeof (NewMasterControl))
				{
					((NewMasterControl)control).EscKeyPressed();
				}				
				else if (control.GetType() == typeof (FileMasterControl))				
				{
					((FileMasterControl)control).EscKeyPressed();
				}
				else if (control.GetType() == typeof (StartMasterControl))				
				{
					((StartMasterControl)control).EscKeyPressed();
				}				
			}
		}

		#endregion Public Methods

		#region Constructors and Destructor

		/// <summary>
		/// Globals.Initialize and the disposeResource subscription both happen here. Any failure is
		/// shown in a message box, which can leave the control partly set up.
		/// </summary>
		public MasterControl()
		{
			try
			{
				InitializeComponent();
				Globals.Initialize();
				DotNetMessage.disposeResource += new DotNetMessage.DisposeResourceHandler(DotNetMessage_disposeResource);
				this.Dock = DockStyle.Fill;
				this.Invalidated += new InvalidateEventHandler(MasterControl_Invalidated);
				_isInvalidated = false;
				_isPainted = false;
			}
			catch (Exception ex)
			{
				MessageBox.Show(ex.Message, "Error");
			}
		}		

		// Need this because it is to be disposed from parent and the handler will be present if it is not removed here.
		private void DotNetMessage_disposeResource()
		{
			// Unsubscribes first, then disposes each cached child and clears its field, so a later
			// SwitchControls would build fresh instances.
			DotNetMessage.disposeResource -= new DotNetMessage.DisposeResourceHandler(DotNetMessage_disposeResource);

			if (_fileMasterControl != null)
			{
				_fileMasterControl.Dispose();
				_fileMasterControl = null;
			}

			if (_startMasterControl != null)
			{
				_startMasterControl.Dispose();
				_startMasterControl = null;
			}

            if (_checkForUpdatesControl != null)
			{
				_checkForUpdatesControl.Dispose();
				_checkForUpdatesControl = null;
			}
		}

		#endregion Constructors and Destructor

		#region Event Handlers

		public void MaserControlChanged(Type controlType, Globals.FILECONTROL_TYPE fileControlType)
		{
			SwitchControls(controlType, fileControlType);
		}

		#endregion Event Handlers

		#region Methods

		/// <summary>
		/// Drawing is suspended around the swap so the emptied panel is not painted. The panel is
		/// always cleared, but a new child is added only once a nonzero ResourceDllPtr has been
		/// set; before that the panel stays empty. CheckForUpdatesControl reads the product name
		/// and version only when first created, so SetProductName and SetProductVersion must be
		/// called before the first switch to it.
		/// </summary>
		public void SwitchControls(Type controlType, Globals.FILECONTROL_TYPE fileControlType)
		{	
			if (controlType == null)
				return;
			
			Globals.SuspendDrawing(this.panelMasterControl);
			
			this.panelMasterControl.Controls.Clear();

			bool loadControls = false;
			IntPtr resourceDllPtrReceived = Globals.ResourceDllPtr;

			if (resourceDllPtrReceived != System.IntPtr.Zero)
			{
				loadControls = true;
			}
			
			if (loadControls)
			{
				if (controlType == typeof(FileMasterControl))
				{
					// A new file screen receives the mode in its constructor, and a cached one is
					// told to change mode through SwitchControl.
					if (_fileMasterControl == null)
						_fileMasterControl = new FileMasterControl(this, fileControlType);
					
					else
						_fileMasterControl.SwitchControl(fileControlType);

					_fileMasterControl.Dock = DockStyle.Fill;
					panelMasterControl.Controls.Add(_fileMasterControl);
				}
				else if (controlType == typeof(StartMasterControl))
				{
					if (_startMasterControl == null)
						_startMasterControl = new StartMasterControl(this);

					_startMasterControl.Dock = DockStyle.Fill;
                    panelMasterControl.Controls.Add(_startMasterControl);
				}
                else if (controlType == typeof(CheckForUpdatesControl))
                {
                    if (_checkForUpdatesControl == null)
                        _checkForUpdatesControl = new CheckForUpdatesControl(Globals.ProductName, Globals.ProductVersion);

                    _checkForUpdatesControl.Dock = DockStyle.Fill;
                    panelMasterControl.Controls.Add(_checkForUpdatesControl);
                }
            }

			Globals.ResumeDrawing(this.panelMasterControl);
		}		

		/// <summary>
		/// Returns null unless the first panel child's exact runtime type is FileMasterControl.
		/// </summary>
		public FileMasterControl GetFileMasterControl()
		{
			if (this.panelMasterControl.Controls.Count == 0 ||
				this.panelMasterControl.Controls[0].GetType() != typeof(FileMasterControl))
				return null;

			return (FileMasterControl)panelMasterControl.Controls[0];
		}

		#endregion Methods		

		#region Registry		
	
		[ComRegisterFunction()] 
		public static void RegisterClass(string i_Key) 
		{ 
			// COM passes the full key path; the HKEY_CLASSES_ROOT prefix is stripped so it can be
			// opened relative to Registry.ClassesRoot.
			StringBuilder sb = new StringBuilder(i_Key);

			sb.Replace(@"HKEY_CLASSES_ROOT\", "");

			RegistryKey temp_key_sub1;			

			RegistryKey key = Registry.ClassesRoot.OpenSubKey(sb.ToString(), true);

			// An empty Control subkey marks the class as an ActiveX control, and CodeBase under
			// InprocServer32 gives the assembly's location.
			temp_key_sub1 = key.CreateSubKey("Control");
			temp_key_sub1.Close();

			temp_key_sub1 = key.OpenSubKey("InprocServer32", true);
			temp_key_sub1.SetValue("CodeBase", System.Reflection.Assembly.GetExecutingAssembly().CodeBase);
			
			temp_key_sub1.Close();

			key.Close();
		} 		
	
		[ComUnregisterFunction()] 
		public static void UnregisterClass(string i_Key) 
		{ 
			StringBuilder sb = new StringBuilder(i_Key);

			sb.Replace(@"HKEY_CLASSES_ROOT\", "");

			RegistryKey key = Registry.ClassesRoot.OpenSubKey(sb.ToString(), true); 
			key.DeleteSubKey("Control", false);
			key.OpenSubKey("InprocServer32", true).DeleteSubKey("CodeBase", false); 
			key.Close();
		}

		#endregion Registry	
	
		#region Privates
		
		#region Event Handlers

		/// <summary>
		/// A paint that no Invalidated event preceded forces one Refresh. _isPainted stops the
		/// nested paint from refreshing again, and both flags are reset after every paint so the
		/// next one is judged on its own.
		/// </summary>
		private void MasterControl_Paint(object sender, System.Windows.Forms.PaintEventArgs e)
		{
			// Invalidated followed by paints, 
			// if not invalidated (a case that happens once), 
			// then the first time it has been painted.
			if (!_isPainted && !_isInvalidated)
			{
				_isPainted = true;
				this.Refresh();
			}
			
			_isInvalidated = false;
			_isPainted = false;
		}

		private void MasterControl_Invalidated(object sender, InvalidateEventArgs e)
		{
			_isInvalidated = true;
		}

		#endregion Event Handlers

		#endregion Privates

		#region Component Designer generated code

		private System.ComponentModel.IContainer components = null;
		private System.Windows.Forms.Panel panelMasterControl;

		/// <summary>
		/// Only designer components are disposed here; the cached child screens are released by the
		/// disposeResource handler instead.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			this.panelMasterControl = new System.Windows.Forms.Panel();
			this.SuspendLayout();
			// 
			// panelMasterControl
			// 
			this.panelMasterControl.BackColor = System.Drawing.Color.White;
			this.panelMasterControl.Dock = System.Windows.Forms.DockStyle.Fill;
			this.panelMasterControl.Location = new System.Drawing.Point(0, 0);
			this.panelMasterControl.Name = "panelMasterControl";
			this.panelMasterControl.Size = new System.Drawing.Size(831, 597);
			this.panelMasterControl.TabIndex = 0;
			// 
			// MasterControl
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.panelMasterControl);
			this.Name = "MasterControl";
			this.Size = new System.Drawing.Size(831, 597);
			this.Paint += new System.Windows.Forms.PaintEventHandler(this.MasterControl_Paint);
			this.ResumeLayout(false);
		}

		#endregion
	}	

	#endregion MasterControl Class
}
