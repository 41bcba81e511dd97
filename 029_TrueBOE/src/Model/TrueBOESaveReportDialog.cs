/*
 * Holds the settings for a Code Pack CommonSaveFileDialog and the result and path it returns.
 * SaveReportActionEnum is set and cleared here but not read by ShowDialog.
 */
using System;
using Microsoft.WindowsAPICodePack.Dialogs;

namespace TrueBOE.Model
{
    public class TrueBOESaveReportDialog
    {
        public string DefaultFileName { get; set; }
        public string Title { get; set; }
        public Global.SaveReportActionEnum SaveReportActionEnum { get; set; }
        public CommonFileDialogFilter Filter { get; set; }
        public string InitialDirectory { get; set; }
        public CommonFileDialogResult CommonFileDialogResult { get; set; }
        public string FileName { get; set; }
        
        public TrueBOESaveReportDialog()
        {
            this.Reset();
        }

        public void Reset()
        {
            DefaultFileName = String.Empty;
            this.Title = String.Empty;
            this.Filter = null;
            this.InitialDirectory = String.Empty;
            // None means no dialog has returned since the last Reset.
            this.CommonFileDialogResult = CommonFileDialogResult.None;
            this.FileName = String.Empty;
            this.SaveReportActionEnum = Global.SaveReportActionEnum.None;
        }

        /// <summary>
        /// Each call builds a new dialog with Filter as its only filter entry, and Reset leaves
        /// Filter null. FileName is copied only when the result is Ok; on Cancel or any other
        /// result it keeps its previous value.
        /// </summary>
        public void ShowDialog()
        {
            CommonSaveFileDialog d = new CommonSaveFileDialog();
            d.DefaultFileName = DefaultFileName;
            d.Title = this.Title;
            d.Filters.Add(this.Filter);
            d.InitialDirectory = this.InitialDirectory;

            this.CommonFileDialogResult = d.ShowDialog();
            if (this.CommonFileDialogResult == CommonFileDialogResult.Ok)
            {
                FileName = d.FileName;
            }

        }
    }
}
