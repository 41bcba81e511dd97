/*
 * Holds the dialog's calculate and ignore captions and whether the user chose to calculate.
 * Calculate starts false and changes only through SetCalculate.
 */
namespace TruePlanningXLVM.ViewModels
{
    public class DirtyExcelHandlerViewModel
    {

        public DirtyExcelHandlerViewModel(string inCalcStr)
        {
            this.Calculate = false;
            this.CalcStr = inCalcStr;
        }
        public bool Calculate { get; private set; }
        public string CalcStr { get; set; }
        public string IgnoreStr { get; set; }
        public void SetCalculate(bool shouldCalc)
        {
            this.Calculate = shouldCalc;
        }
    }
}
