/*
 * A Windows Forms user control, exposed to COM with a ProgId, that hosts one SearchFindings child
 * filling its whole area. It forwards its public calls for disconnecting databases, the Enter key
 * and default values to that child. Its adapter pointer goes into a static on DotNetMessage, so
 * every instance in the process shares it. Its COM register and unregister hooks add a Control
 * subkey and a CodeBase value under the class key, then remove them again.
 */
using System;
using System.Windows.Forms;
using ValdeTo.Controls;
using ValdeTo.Message;
using System.Drawing;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Text;

namespace ValdeTo
{
    /// <summary>
    /// FindingsSearchControl that provides a simple search control on a Findings database
    /// </summary>
    [ProgId("ValdeTo.SearchControl.16.4")]
    [ClassInterface(ClassInterfaceType.None)]
    public class FindingsSearchControl : UserControl, IValdeToInterface
    {
        private string _dataSetConnectionString = string.Empty;
        /// <summary>
        /// This child receives every forwarded call and is created once in the constructor.
        /// </summary>
        private SearchFindings _searchFindings;
        public FindingsSearchControl()
        {
            // The designer setup runs first so that the control's size and scaling are set before
            // the child is docked into it.
            InitializeComponent();

            this.Dock = DockStyle.Fill;
            _searchFindings = new SearchFindings();
            _searchFindings.Dock = DockStyle.Fill;
            // InitializeComponent adds no child controls, so on construction the count is zero and
            // the search child is added once.
            if (this.Controls.Count == 0)     //1st time
            {
                this.Controls.Add(_searchFindings);
            }
        }

        //*****************************************************
        #region "OnMae930a Events"
        public void DisconnectAllDatabases()
        {
            if (_searchFindings != null)
                _searchFindings.DisconnectAllDatabases();
        }
        public void EnterKeyPressed()
        {
            // This method has no null check and relies on the constructor having created the
            // child.
            _searchFindings.EnterKeyPressed();
        }
        #endregion

        //*****************************************************
        #region Implement IValdeTo

        public void SetDefaultValues(string findingDataSetDBFilePath, string findingDataSetSearchString)
        {
            _searchFindings.SetDefaultValues(findingDataSetDBFilePath, findingDataSetSearchString);
        }

        public void SetAdapterDllPtr(IntPtr adapterDllPtr)
        {
            // The value is stored in a static, so setting it from any instance replaces it for all
            // of them.
            DotNetMessage.AdapterDllPtr = adapterDllPtr;
        }

        public void SetResourceDllPtr(IntPtr resourceDllPtr)
        {
            throw new NotSupportedException();
        }

        #endregion Implement IValdeTo

        //*****************************************************
        #region Public Static Methods

        [ComRegisterFunction]
        public static void RegisterClass(string i_Key)
        {
            // Strip off HKEY_CLASSES_ROOT\ from the passed key as OpenSubKey  
            // doesn't expect it.  Write out the subkey.
            StringBuilder sKey = new StringBuilder(i_Key);
            // For example, "HKEY_CLASSES_ROOT\CLSID\{id}" becomes "CLSID\{id}", which is relative
            // to Registry.ClassesRoot.
            sKey.Replace(@"HKEY_CLASSES_ROOT\", "");
            Microsoft.Win32.RegistryKey rk = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(sKey.ToString(), true);
            // COM hosts read an empty Control subkey as marking the class as an ActiveX control.
            Microsoft.Win32.RegistryKey ctrl = rk.CreateSubKey("Control");
            ctrl.Close();

            Microsoft.Win32.RegistryKey inprocServer32 = rk.OpenSubKey("InprocServer32", true);
            // The CodeBase value records the assembly's location, so COM can load it from that
            // path.
            inprocServer32.SetValue("CodeBase", Assembly.GetExecutingAssembly().CodeBase);
            inprocServer32.Close();

            // Finally close the main key
            rk.Close();
        }

        [ComUnregisterFunction()]
        public static void UnregisterClass(string i_Key)
        {
            // Strip off HKEY_CLASSES_ROOT\ from the passed key as OpenSubKey  
            // doesn't expect it.  Write out the subkey.
            StringBuilder sKey = new StringBuilder(@i_Key);
            sKey.Replace(@"HKEY_CLASSES_ROOT\", "");
            Microsoft.Win32.RegistryKey rk = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(sKey.ToString(), true);

            // Passing false suppresses the exception if the subkey is already gone, so
            // unregistering twice does not throw on this step.
            rk.DeleteSubKey("Control", false);
            Microsoft.Win32.RegistryKey ipsc = rk.OpenSubKey("InprocServer32", true);
            // Passing false here also ignores a missing CodeBase value.
            ipsc.DeleteValue("CodeBase", false);
            ipsc.Close();
            rk.Close();
        }

        #endregion Public Static Methods

        //*****************************************************
        #region Component Designer generated code
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // Owned components are released only on an explicit Dispose, not during finalization.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.SuspendLayout();
            // 
            // FindingsSearchControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Name = "FindingsSearchControl";
            this.Size = new System.Drawing.Size(762, 447);
            this.ResumeLayout(false);

        }

        #endregion
    }
}
