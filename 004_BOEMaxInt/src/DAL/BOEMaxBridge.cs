/*
 * Talks to the remote ApiDataService through a generated WCF client. Each method builds its own
 * client from the "BasicHttpBinding_ApiDataService" endpoint configuration and a ClientCred whose
 * user, password and profile fields go through Encryption.Encrypt. GetEstimateList returns project
 * names; GetWbs turns an exported budget into flat rows of WBS ids with numbered resource
 * children; PushResourceHours writes resource values from a WbsElement map into the exported
 * budget and imports only the changed rows back.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using BOEMaxApiUtilities;
using BOEMaxInt.Domain;
using BOEMaxInt.svcData;


namespace BOEMaxInt.DAL
{
    public class BOEMaxBridge : IBOEMaxBridge
    {



        public List<string> GetEstimateList(string inUserName, string inPass)
        {
            List<string> eNames = new List<string>();

            ApiDataServiceClient BOEMaxApiDataServiceClient = new ApiDataServiceClient("BasicHttpBinding_ApiDataService");
            ClientCred Authentication = new ClientCred();

            Authentication.UserName = Encryption.Encrypt(inUserName);
            Authentication.PassWord = Encryption.Encrypt(inPass);
            Authentication.ProfileID = Encryption.Encrypt("YOUR_PROFILE_ID");
            Authentication.SystemMode = DataTablesSystemModeValue.BOEMax;

            // Names are returned in the order the service gives the projects.
            ProjectTbl[] Items = BOEMaxApiDataServiceClient.GetAllProjects(Authentication);

            foreach (var item in Items.ToList())
            {
                eNames.Add(item.project);
            }

            return eNames;
        }

        public List<List<string>> GetWbs(string estName, string userName, string password)
        {
            List<string> eNames = new List<string>();

            ApiDataServiceClient BOEMaxApiDataServiceClient = new ApiDataServiceClient("BasicHttpBinding_ApiDataService");
            ClientCred Authentication = new ClientCred();

            Authentication.UserName = Encryption.Encrypt(userName);
            Authentication.PassWord = Encryption.Encrypt(password);
            Authentication.ProfileID = Encryption.Encrypt("YOUR_PROFILE_ID");
            Authentication.SystemMode = DataTablesSystemModeValue.BOEMax;

            //1. Get proj details to get bdn of used cost flin
            var projInfo = BOEMaxApiDataServiceClient.GetProject(estName, Authentication)[0];

            var assignmentcodestructure1 = projInfo.assignmentcodestructure1;

            var resourceStructure = projInfo.resourcestructure;

            SortedDictionary<string, string> rList = new SortedDictionary<string, string>();
            // Maps each resource code to its description for the resource structure "CMS_RES"; a
            // code repeated by the service makes SortedDictionary.Add throw ArgumentException.
            var resDetailList = BOEMaxApiDataServiceClient.GetResourceDetailsByResourceStructure("CMS_RES", Authentication);

            foreach (var resDetail in resDetailList)
            {
                rList.Add(resDetail.resourcecode, resDetail.resourcedescription);
            }

                // mList is keyed by id and sorted, so a WBS id such as "1.2" comes before its
                // generated children "1.2.1" and "1.2.2".
                SortedDictionary<string,string> mList = new SortedDictionary<string,string>();

            BudgetTbl[] Items = BOEMaxApiDataServiceClient.ExportBudget(estName, Authentication);
          

            // Only the first budget row for each assignment1 is used; later rows with the same WBS
            // id add neither a row nor resources.
            foreach (var item in Items.ToList())
            {
                //Parse through budget to get wbs
                if (!mList.ContainsKey(item.assignment1))
                {
                    mList.Add(item.assignment1, item.assignment1description);

                    if (item.resources != null)
                    {
                        // Resources are numbered from 1 in budget order: a row "1.2" with
                        // resources LAB and MAT yields keys "1.2.1" and "1.2.2", each described as
                        // code, " - ", then the looked-up description.
                        int resCount = 1;
                        foreach (var res in item.resources)
                        {
                            string key = item.assignment1;
                            key = key + "." + resCount.ToString();

                            // An unknown resource code keeps its code, with an empty description.
                            var desc = res.resourcecode + " - " + ((rList.ContainsKey(res.resourcecode)) ? rList[res.resourcecode] : "");

                            // A generated key such as "1.2.1" that equals a real WBS id is
                            // skipped.
                            if (!mList.ContainsKey(key))
                            {
                                mList.Add(key, desc);
                            }

                            resCount = resCount + 1;
                        }

                    }

                }

            }

            // Each row is [id, description, "0.0"], in mList's sorted key order.
            List<List<string>> retList = new List<List<string>>();

            //Create target struct
            foreach (var mi in mList)
            {
                var tpList = new List<string>();

                tpList.Add(mi.Key);
                tpList.Add(mi.Value);
                tpList.Add("0.0");

                retList.Add(tpList);
            }

            return retList;

        }

        public void PushResourceHours(SortedDictionary<string, WbsElement> wbsData, string estName, string userName, string password)
        {
            ApiDataServiceClient BOEMaxApiDataServiceClient = new ApiDataServiceClient("BasicHttpBinding_ApiDataService");
            ClientCred Authentication = new ClientCred();

            Authentication.UserName = Encryption.Encrypt(userName);
            Authentication.PassWord = Encryption.Encrypt(password);
            Authentication.ProfileID = Encryption.Encrypt("YOUR_PROFILE_ID");
            Authentication.SystemMode = DataTablesSystemModeValue.BOEMax;

            // The budget is exported first so that unmatched rows and resources keep the values
            // the service already holds.
            var budget = BOEMaxApiDataServiceClient.ExportBudget(estName, Authentication);

            List<BudgetTbl> buTarget = new List<BudgetTbl>();

            foreach (var src in wbsData)
            {
                //Parse through budget to find the matching wbs
                string bValStr = src.Value.Id;

                // Every budget row whose assignment1 equals the element's Id is visited, and each
                // of the element's resources is matched by resourcecode against Resource.Id.
                foreach (var item in budget)
                {
                    if (item.assignment1 == bValStr)
                    {
                        foreach (var res in src.Value.resList)
                        {
                            foreach (var resInBud in item.resources)
                            {
                                if (resInBud.resourcecode == res.Value.Id)
                                {
                                    if (res.Value.Value > 0)//Only if value avail, can usually get 0.00 on every res
                                    {
                                        // Convert.ToDecimal turns a summed value such as 3.5 into
                                        // 3.5m, written over the exported value.
                                        resInBud.value = Convert.ToDecimal(res.Value.Value);


                                        //Add item to target if not exist
                                        var findInBuTarget = buTarget.Where(z => z.assignment1 == item.assignment1);
                                        // A budget row is queued once per assignment1, however
                                        // many of its resources were updated.
                                        if (findInBuTarget.Count() == 0)
                                        {
                                            buTarget.Add(item);
                                        }
                                    }
                                }
                            }
                        }

                    }
                }
            }

            // Only rows with at least one positive matched value are sent; if none matched, an
            // empty array is imported.
            BOEMaxApiDataServiceClient.ImportBudget(estName, buTarget.ToArray(), Authentication);
        }
    }
}
