using System.Collections.Generic;
using TruePlanningXLDomain;
using TruePlanningXLVM.ViewModels;

namespace TruePlanningXLAddin.GUI
{
    /// <summary>
    /// Picks the temporal inputs (catalog, cost object, input) that get temporal sheets.
    /// </summary>
    public class TemporalSelect : CatalogTreeForm, ISelTemporals
    {
        private TemporalSelectedViewModel myVM;

        public TemporalSelect()
        {
            this.Text = LocalResources.TpXlRes.Ribbon_Btn_SelTemporals;
            this.tv_ToBeSelected.AfterSelect += (s, e) => myVM.SelectedToBeTreeNode(e.Node.FullPath);
            this.tv_Selected.AfterSelect += (s, e) => myVM.InputSelectedForRemoval(e.Node.FullPath);
            this.btn_Add.Click += (s, e) => myVM.AddButtonPressed();
            this.btn_Remove.Click += (s, e) => myVM.RemoveButtonPressed();
            this.btn_Clear.Click += (s, e) => myVM.ClearButtonPressed();
            this.btn_OK.Click += (s, e) => myVM.OKClicked();
            this.btn_Cancel.Click += (s, e) => myVM.CancleClicked();
        }

        public void SetVM(TemporalSelectedViewModel inVM)
        {
            this.myVM = inVM;
        }

        public void SetToBeSelectedTree(List<CatalogDef> data)
        {
            FillTree(this.tv_ToBeSelected, data, false);
        }

        public void SetSelectedTree(List<CatalogDef> data)
        {
            FillTree(this.tv_Selected, data, false);
        }
    }
}
