/*
 * Links an external estimating service to a local map file read and written through
 * GenXmlHandlerFactory's current handler. Callers first set run mode, credentials, selected
 * estimate and target file; each later call passes the run mode to the static BOEMaxBridgeFactory
 * and fetches a bridge with it. CreateInboundBOEMaxWbs pulls the selected estimate's WBS through
 * the bridge and has the handler save it to the target file. PushDataToBOEMax goes the other way:
 * it reads the map file, groups resource rows under their WBS rows with summed hours, and hands
 * the result to the bridge.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using BOEMaxInt.DAL;
using BOEMaxInt.Domain;
using System.Text.RegularExpressions;
using LaunchPadUtility;

namespace BOEMaxInt.BL
{
    public class BOEMaxEstimateManager : IBOEMaxEstimateManager
    {
        private string _targetFile;
        /// <summary>
        /// Passed as text to BOEMaxBridgeFactory.SetRunMode, where only "Prod", "Test", "Provided"
        /// and "Undefined" change the factory's mode.
        /// </summary>
        private string _runMode;
        private string _selectedEstimate;
        private string UserName;
        private string Password;
      
        public BOEMaxEstimateManager()
        {
            // With "Undefined" the factory hands back null, so a real mode must be set before any
            // method that calls the bridge.
            _runMode = "Undefined";
        }

        public List<string> GetEstimateList()
        {
            //Set runmode in factory
            BOEMaxBridgeFactory.SetRunMode(_runMode);

            // The factory's mode is static and shared, so it is set again right before each bridge
            // is fetched.
            return BOEMaxBridgeFactory.GetBOEMaxBridge().GetEstimateList(UserName, Password);
        }

        public void SetTargetFile(string filename)
        {
            _targetFile = filename;
        }

        public void SetRunMode(string runMode)
        {
            _runMode = runMode;
        }

        public void SetSelectedEstimate(string estName)
        {
            _selectedEstimate = estName;
        }

        public void SetBOEMaxCredentials(string inUserName, string inPassword)
        {
            UserName = inUserName;
            Password = inPassword;

            
        }

        public void CreateMapFile()
        {
        }
         
        public void PushDataToBOEMax(string tpMapFile, string targetEstimateName) 
        {
         
            //Read from tpFile, convert to BOEMax obj and call generic pusher
            string inPath = AppDomain.CurrentDomain.BaseDirectory;

            //First: - Get dictionary to build model
            SortedDictionary<Guid, List<List<string>>> hours;
            // All three reads below parse the same map file, resolved against the application base
            // directory.
            var genHandler = GenXmlHandlerFactory.GetCurrentHandler();

            hours = genHandler.GetHoursByMonthPerWbsElement(tpMapFile, inPath);

            var wbsMap = genHandler.GetWBSMapFromMapFile(tpMapFile, inPath);

            var groupIds = genHandler.GetWbsIdsInOrder(tpMapFile, inPath);


            SortedDictionary<string,WbsElement> wbsData = new SortedDictionary<string,WbsElement>();
            WbsElement currWbsElement = new WbsElement();

            // Rows are taken in wbsMap's order: a row without " - " becomes the current WBS
            // element, and the resource rows after it are attached to that element until the next
            // WBS row.
            foreach(var wbs in wbsMap)
            {
                string itemId = wbs.Value[0];
                string itemDesc = wbs.Value[1];
                // The third column must be GUID text, else the Guid constructor throws
                // FormatException and the push stops.
                Guid fuLstId = new Guid(wbs.Value[2]);

                // A resource row is recognised only by " - " in its description, the form GetWbs
                // writes for every resource.
                if (itemDesc.Contains(" - ")) // resource
                {
                    if(!currWbsElement.ResExists(itemId))
                    {
                         Resource res = new Resource();
                         res.Desc = itemDesc;
                         res.Id = GetBOEMaxResourceCode(itemDesc);

                         // All cells for the row's GUID are added up; for [["1.5","2"],["n/a"]]
                         // the sum is 3.5, since text that does not parse as a double is skipped.
                         double hSum = 0;
                         if (hours.ContainsKey(fuLstId)) 
                         {
                             foreach (var x in hours[fuLstId])
                             {
                                 foreach (var y in x)
                                 {
                                     double tempX = 0;
                                     if (Double.TryParse(y, out tempX))
                                     {
                                         hSum +=  tempX;
                                     }
                                 }
                             }
                         }

                         res.Value = hSum;
                         currWbsElement.AddRes(res);
                    }
                }
                else 
                {
                    WbsElement tpEl =  new WbsElement()
                    {
                        Id = itemId,
                        Desc = itemDesc
                    };
                   
                    // The new element becomes current even when its id is already stored; wbsData
                    // keeps the first element for each id.
                    currWbsElement = tpEl;

                    if (!wbsData.ContainsKey(tpEl.Id)) 
                    {
                        wbsData.Add(tpEl.Id, tpEl);
                    }
                        
                }   
            }

            BOEMaxBridgeFactory.SetRunMode(_runMode);

            BOEMaxBridgeFactory.GetBOEMaxBridge().PushResourceHours(wbsData,_selectedEstimate, UserName, Password);
        }

        /// <summary>
        /// Regex.Split on " - " keeps the text before the first separator, so "LAB1 - Engineer"
        /// gives "LAB1"; a description without the separator comes back whole. PushResourceHours
        /// matches this code against the budget's resourcecode.
        /// </summary>
        private string GetBOEMaxResourceCode(string desc) 
        {
            string pattern = " - ";
            var ret = Regex.Split(desc, pattern);

            return ret[0];
        }

        /// <summary>
        /// Drops the last dot-separated segment: "1.2.3" gives "1.2", and an id with no dot gives
        /// an empty string.
        /// </summary>
        private string GetWbsIdParent(string inWbsId) 
        {
            StringBuilder sb = new StringBuilder();
            string[] arr = inWbsId.Split('.');
            
            for (int i = 0; i < arr.Length-1; i++)
            {
                if (sb.Length > 0)
                {
                    sb.Append(".");
                }
                
                sb.Append(arr[i]);
            }

            return sb.ToString();
        }

        /// <summary>
        /// The bridge returns rows of [id, description, "0.0"], which the handler writes to
        /// _targetFile together with the command string.
        /// </summary>
        public void CreateInboundBOEMaxWbs() 
        {
            //Get a real estimate
            List<List<string>> inList;
            BOEMaxBridgeFactory.SetRunMode(_runMode);
            inList = BOEMaxBridgeFactory.GetBOEMaxBridge().GetWbs(_selectedEstimate, UserName, Password);

            //Send it to inbound
            GenXmlHandlerFactory.GetCurrentHandler()
                                    .SaveXmlFromExternalDataToLoadNewWbsWithCostWithExistingPBS
                                            (inList, 
                                             string.Empty, 
                                             "targetPath", 
                                             string.Empty, 
                                             @".\", 
                                             GetCommandString(), 
                                             _targetFile);
        }

        /// <summary>
        /// Joins four fixed tokens with "~!~", giving "BOEMax~!~BOEMaxInt.exe~!~boemax~!~Output".
        /// </summary>
        private string GetCommandString()
        {
            StringBuilder mappingCommandStr = new StringBuilder();

            mappingCommandStr.Append("BOEMax");
            mappingCommandStr.Append("~!~");
            mappingCommandStr.Append("BOEMaxInt.exe");
            mappingCommandStr.Append("~!~");
            mappingCommandStr.Append("boemax");
            mappingCommandStr.Append("~!~");
            mappingCommandStr.Append("Output");

            return mappingCommandStr.ToString();
        }

    }
}
