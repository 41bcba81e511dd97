using System;
using System.Collections.Generic;
using System.Data;

namespace LaunchPadUtility
{
    public interface IExcelAccess
    {
        SortedDictionary<int, List<string>> GetWBSFromQDV(string fileName);
        void StoreDataInQDVExcel(string fileName, SortedDictionary<Guid, List<string>> data, DataTable fiscalData);
    }
}
