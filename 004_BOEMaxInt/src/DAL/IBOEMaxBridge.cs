/*
 * Operations a bridge must offer: list estimates, read an estimate's WBS as text rows, and push
 * resource hours.
 */
using System.Collections.Generic;
using BOEMaxInt.Domain;

namespace BOEMaxInt.DAL
{
    public interface IBOEMaxBridge
    {
        List<string> GetEstimateList(string inUserName, string inPass);
        List<List<string>> GetWbs(string estName, string userName, string password);
        void PushResourceHours(SortedDictionary<string, WbsElement> wbsData, string estName, string userName, string password);
    }
}
