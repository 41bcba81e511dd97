/*
 * Holds the title and filter for a Win32 SaveFileDialog, then the result and chosen path after
 * ShowDialog.
 */
using System;
using Microsoft.Win32;

namespace TrueBOE.Model
{
    public class TrueBOESaveFileDialog
    {
        public string Title { get; set; }
        public string Filter { get; set; }
        public Nullable<bool> SaveFileDialogResult { get; set; }
        public string FileName { get; set; }

        public TrueBOESaveFileDialog()
        {
            this.Reset();
        }
        
        public void Reset()
        {
            this.Title = String.Empty;
            this.Filter = String.Empty;
            this.SaveFileDialogResult = null;
            this.FileName = String.Empty;
        }
        
        /// <summary>
        /// FileName is not given to the dialog, only read back from it. On any result but true it
        /// keeps its earlier value.
        /// </summary>
        public void ShowDialog()
        {
            SaveFileDialog d = new SaveFileDialog();
            d.Title = this.Title;
            d.Filter = this.Filter;
            this.SaveFileDialogResult = d.ShowDialog();
            if(this.SaveFileDialogResult.GetValueOrDefault())
            {
                this.FileName = d.FileName;
            }
        }
    }
}
