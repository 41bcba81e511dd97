/*
 * Stands in for the service when the run mode is "Test", returning fixed data and ignoring
 * credentials.
 */
using System.Collections.Generic;
using BOEMaxInt.Domain;

namespace BOEMaxInt.DAL
{
    public class BOEMaxBridgeStub : IBOEMaxBridge
    {
        //Parameter is used to init a real connection to BOEMAx, test version does not 
        public List<string> GetEstimateList(string inUserName, string inPass)
        {
            List<string> testPropNames = new List<string>();
            testPropNames.Add("A");
            testPropNames.Add("B");
            return testPropNames;
        }

        /// <summary>
        /// A single row ["x","y","Z"] in the same three-column shape GetWbs returns.
        /// </summary>
        public List<List<string>> GetWbs(string estName,string userName, string password)
        {
            List<List<string>> returnList = new List<List<string>>();

            var tpList = new List<string>();
            tpList.Add("x");
            tpList.Add("y");
            tpList.Add("Z");

            returnList.Add(tpList);

            return returnList;
        }

        /// <summary>
        /// Discards the data; nothing is sent.
        /// </summary>
        public void PushResourceHours(SortedDictionary<string, WbsElement> wbsData, string estName, string userName, string password)
        { }
    }

}
