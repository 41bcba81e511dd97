/*
 * Form contract: GetTreeData returns tree data for a path as an object[,], two setters fill the
 * CatalogDef trees, and CloseDialog closes the form.
 */
using System.Collections.Generic;
using TruePlanningXLDomain;

namespace TruePlanningXLVM.ViewModels
{
    public interface ISelCalculator
    {
        object[,] GetTreeData(string path);
        void SetToBeSelectedTree(List<CatalogDef> data);
        void SetSelectedTree(List<CatalogDef> data);
        void CloseDialog();
    }
}
