/*
 * Passes one calculator input's context and its candidate values to a lookup form, and records the
 * value the user picks. The caller first calls SetForm and SetData; UpdateFormWithData then pushes
 * the six stored values to the form. InputSelected stores the pick. OK clears IsCancled and
 * closes; Cancel closes and leaves it true. IsCanceled(bool) lets the form set the flag directly.
 */
using System.Collections.Generic;

namespace TruePlanningXLVM.ViewModels
{
    public class LookupCalcValViewModel
    {
        ILookupCalVals myForm;
        public LookupCalcValViewModel()
        {
            IsCancled = true;
        }
        public bool IsCancled { get; private set; }
        public string SelectedVal { get; private set; }
        public void SetForm(ILookupCalVals inForm)
        {
            myForm = inForm;
        }
        private string _catName;
        private string _coName;
        private string _IName;
        private string _calcName;
        private string _calcInputName;
        private List<string> _calcInputVals;
        /// <summary>
        /// Stores the values as given, including the list reference; nothing is sent to the form
        /// until UpdateFormWithData.
        /// </summary>
        public void SetData(string catName, string coName, string iName, string calcName, string calcInputName, List<string> calcINames)
        {
            _catName = catName;
            _coName = coName;
            _IName = iName;
            _calcName = calcName;
            _calcInputName = calcInputName;
            _calcInputVals = calcINames;
        }
        public void OKClicked()
        {
            IsCancled = false;
            myForm.CloseMe();
        }
        public void CancelClicked()
        {
            myForm.CloseMe();
        }

        public void InputSelected(string name)
        {
            this.SelectedVal = name;
        }
        public void IsCanceled(bool cancel)
        {
            IsCancled = cancel;
        }
        public void UpdateFormWithData()
        {
            myForm.SetData(_catName, _coName, _IName, _calcName, _calcInputName, _calcInputVals);
        }

    }
}
