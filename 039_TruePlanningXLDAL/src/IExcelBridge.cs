/*
 * Declares one operation that reformats a worksheet described by ExcelSheetInfo.
 */
using TruePlanningXLDomain;

namespace TruePlanningXLDAL
{
    public interface IExcelBridge
    {
        void ReformatSheetById(ExcelSheetInfo si);
    }
}
