/*
 * Form contract: SetVM attaches a LookupCalcValViewModel, SetData passes five names and a list of
 * values, and CloseMe dismisses the form.
 */
using System.Collections.Generic;

namespace TruePlanningXLVM.ViewModels
{
    public interface ILookupCalVals
    {
        void CloseMe();

        void SetData(string familyName, string coName, string inputName, string calcName, string calcInputName, List<string> calcInputVals);

        void SetVM(LookupCalcValViewModel inVM);
    }
}
