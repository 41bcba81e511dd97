/*
 * Form contract: fill two CatalogDef trees, read tree data for a path as an object[,], and close
 * the dialog.
 */
using System.Collections.Generic;
using TruePlanningXLDomain;

namespace TruePlanningXLVM.ViewModels
{
    public interface ISelTemporals
    {
        void SetToBeSelectedTree(List<CatalogDef> data);
        void SetSelectedTree(List<CatalogDef> data);
        void CloseDialog();
        object[,] GetTreeData(string path);
    }
}
