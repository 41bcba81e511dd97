/*
 * Holds the settings for a Win32 OpenFileDialog and the outcome of showing it: callers set the
 * properties, call ShowDialog, then read OpenFileDialogResult and FileName.
 */
using System;
using Microsoft.Win32;

namespace TrueBOE.Model
{
    public class TrueBOEOpenFileDialog
    {
        public string FileName { get; set; }
        public string Filter { get; set; }
        public bool CheckFileExists { get; set; }
        public Nullable<bool> OpenFileDialogResult { get; set; }

        public TrueBOEOpenFileDialog()
        {
            Reset();
        }

        public void Reset()
        {
            this.FileName = String.Empty;
            this.Filter = String.Empty;
            this.CheckFileExists = false;
            this.OpenFileDialogResult = null;
        }

        /// <summary>
        /// A new dialog is built from the current properties on each call. FileName is replaced
        /// only on a true result, so it keeps its earlier value on false or null.
        /// </summary>
        public void ShowDialog()
        {
            OpenFileDialog d = new OpenFileDialog();
            d.FileName = this.FileName;
            d.Filter = this.Filter;
            d.CheckFileExists = this.CheckFileExists;
            this.OpenFileDialogResult = d.ShowDialog();
            if(this.OpenFileDialogResult.GetValueOrDefault())
            {
                this.FileName = d.FileName;
            }
        }
    }

}
