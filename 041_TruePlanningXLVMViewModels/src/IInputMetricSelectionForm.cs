/*
 * Lets a view model drive a selection form: it fills the cost object, input and metric lists,
 * loads two grids from DataTables, and closes the form.
 */
using System.Collections.Generic;
using System.Data;

namespace TruePlanningXLVM.ViewModels
{
    public interface IinputMetricSelectionForm
    {
        void SetCostObjectList(List<string> coList);
        void SetInputList(List<string> inputList);
        void SetMetricList(List<string> metricList);
        void SetSelectedElementsDataGrid(DataTable dt);
        void SetSelectedTemporalInputsDataGrid(DataTable dt);
        void CloseDialog();
    }
}
