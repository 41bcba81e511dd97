using System.Collections.Generic;
using TruePlanningXLDomain;
using TruePlanningXLVM.ViewModels;

namespace TruePlanningXLAddin.GUI
{
    /// <summary>
    /// Picks the calculators (catalog, cost object, input, calculator) that get calculator sheets.
    /// </summary>
    public class CalculatorSelect : CatalogTreeForm, ISelCalculator
    {
        private CalculatorSelectedViewModel myVM;

        public CalculatorSelect()
        {
            this.Text = LocalResources.TpXlRes.Ribbon_Btn_SetupCalcs;
            this.tv_ToBeSelected.AfterSelect += (s, e) => myVM.SelectedToBeTreeNode(e.Node.FullPath);
            this.tv_Selected.AfterSelect += (s, e) => myVM.CalculatorSelectedForRemoval(e.Node.FullPath);
            this.btn_Add.Click += (s, e) => myVM.AddButtonPressed();
            this.btn_Remove.Click += (s, e) => myVM.RemoveButtonPressed();
            this.btn_Clear.Click += (s, e) => myVM.ClearButtonPressed();
            this.btn_OK.Click += (s, e) => myVM.OKClicked();
            this.btn_Cancel.Click += (s, e) => myVM.CancleClicked();
        }

        public void SetVM(CalculatorSelectedViewModel inVM)
        {
            this.myVM = inVM;
        }

        public void SetToBeSelectedTree(List<CatalogDef> data)
        {
            FillTree(this.tv_ToBeSelected, data, true);
        }

        public void SetSelectedTree(List<CatalogDef> data)
        {
            FillTree(this.tv_Selected, data, true);
        }
    }
}
