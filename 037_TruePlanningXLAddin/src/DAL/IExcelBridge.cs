/*
 * Declares the sheet-level operations the add-in needs from Excel: reformatting a named sheet from
 * table or nested-list data, writing rows or chosen columns, and reading headers, data and metrics
 * back.
 */
using System.Collections.Generic;
using System.Data;
using TruePlanningXLDomain;

namespace TruePlanningXLAddin.DAL
{
    public interface IExcelBridge
    {
        void ReformatSheet(string sheetName, DataTable dt, string titleCellVal);
        void ReformatSheet(string sheetName, List<List<string>> inData, string titleCellVal);
        void ReformatSheet(string sheetName, List<List<string>> inData);
        List<Header> GetHeadersFromSheet(string sheetType);
        void FillSheetWithData(string sheetType, List<List<string>> data);
        void FillSheetWithDataByColumn(string sheetType, DataTable data, SortedDictionary<string, int> headers);
        string GetExcelSheetWithId(string id);
        /// <summary>
        /// coList is passed by ref, so an implementation may replace the caller's list reference
        /// instead of only adding to it.
        /// </summary>
        void GetMetrics(string fileName, List<string> metsUsed, List<CostObjectDef> coDefList, ref List<TPCostObject> coList);
        void FillShetWithDataByColumn(string sheetType, List<List<string>> data, List<int> colsUsed);
        ExcelData GetSheetData(string sheetType);
    }
}
