/*
 * Holds the input-view names and cost-object filter options supplied by the caller, and the user's
 * pick from each. Both picks start empty until the setters run. IsCanceled starts true, and only
 * OKClicked sets it false. SetForm must be called before OK or Cancel, because both close the
 * dialog through the stored form.
 */
using System;
using System.Collections.Generic;

namespace TruePlanningXLVM.ViewModels
{
    public class InputViewPbsViewModel
    {
        IinputViewPbsForm myForm;
        public string SelectedInputViewName;
        public List<string> InputViewNames;
        public string SelectedCostObjectFilterOption;
        public List<string> CostObjectFilterOptions;
        public Boolean IsCanceled;
        public InputViewPbsViewModel(List<string> inputViewNames, List<string> filterNames)
        {
            InputViewNames = inputViewNames;
            SelectedInputViewName = string.Empty;
            CostObjectFilterOptions = filterNames;
            SelectedCostObjectFilterOption = string.Empty;
            IsCanceled = true;
        }
        public void OKClicked()
        {
            IsCanceled = false;
            myForm.Close();
        }
        public void CancelClicked()
        {
            // Sets the flag back to true in case an earlier OK had cleared it.
            IsCanceled = true;
            myForm.Close();
        }

        public void SetInputViewName(string inputViewName)
        {
            SelectedInputViewName = inputViewName;
        }

        public void SetFilterOption(string filterOption)
        {
            SelectedCostObjectFilterOption = filterOption;
        }
        public void SetForm(IinputViewPbsForm form)
        {
            myForm = form;
        }
    }
}
