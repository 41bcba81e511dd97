/*
 * Contract between a view model and a grid-based form for choosing inputs and metrics. The view
 * model loads the grid from a DataTable and feeds the form CatalogDef tree data. It reads tree
 * data back for a path as an object[,]. Most other members pass one boolean option each, such as
 * sorting, named ranges, unit display and disabling the grid.
 */
using System.Collections.Generic;
using System.Data;
using TruePlanningXLDomain;

namespace TruePlanningXLVM.ViewModels
{
    public interface ISelInputsMetricsForm
    {
        void SetGridData(DataTable dt);
        void CloseDialog();
        void SelectGridColumn(int col);
        object[,] GetTreeData(string path);
        void SetTreeInfo(List<CatalogDef> data);
        void SetVMIgnoreColumnDisplayIndex(bool ignore);
        void SetEmptyImpMetListMsgFlag(bool show);
        void DisplayDupWarning();
        void DisableGrid(bool isDisabled);
        void SetIncludeAllInputs(bool includeAllInputs);
        void SetUpdateOutputsOnlyOnCalculate(bool updateOutsOnly);
        void SetUpdateOutputsOnlyOnOpen(bool updateOutsOnly);
        void SetGenNamedRanges(bool GenNamedRanges);
        void SetSortAlpha(bool sortAlpha);
        void SetCloseInitiated(bool closeStarted);
        void SetUnitWithMetricHeader(bool inUnitWithMetricHeader);
        void SetUnitWithMetricValue(bool inUnitWithMetricValue);
        void SetAutoFormatColumns(bool autoFormatColumns);
    }
}
