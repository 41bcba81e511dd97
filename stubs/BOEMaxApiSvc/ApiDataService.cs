// Replacement of the BOEMax web service, a server that can't be had: a WCF service over BasicHttpBinding on this
// machine that answers the five operations BOEMaxInt (004) calls, from the projects, resource structures and budgets
// held in its data file (BOEMaxData.xml) and from the budget rows it is sent, which it keeps in that file. Sign-in is
// not rebuilt: the encrypted credentials are taken as sent.
// Start: mono BOEMaxApiSvc.exe [data file] [address]; the address defaults to the one in 004's App.config.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.Serialization;
using System.ServiceModel;
using System.Xml;

namespace BOEMaxApiSvc
{
    [ServiceContract(Namespace = "data.service", Name = "ApiDataService")]
    public interface IApiDataService
    {
        [OperationContract] ProjectTbl[] GetAllProjects(ClientCred clientCred);
        [OperationContract] ProjectTbl[] GetProject(string project, ClientCred clientCred);
        [OperationContract] ResourceDetailTbl[] GetResourceDetailsByResourceStructure(string resourceStructure, ClientCred clientCred);
        [OperationContract] BudgetTbl[] ExportBudget(string project, ClientCred clientCred);
        [OperationContract] void ImportBudget(string project, BudgetTbl[] budget, ClientCred clientCred);
    }

    [DataContract] public enum DataTablesSystemModeValue { [EnumMember] BOEMax }

    [DataContract]
    public class ClientCred
    {
        [DataMember] public string PassWord;
        [DataMember] public string ProfileID;
        [DataMember] public DataTablesSystemModeValue SystemMode;
        [DataMember] public string UserName;
    }

    [DataContract]
    public class ProjectTbl
    {
        [DataMember] public string assignmentcodestructure1;
        [DataMember] public string description;
        [DataMember] public string project;
        [DataMember] public string resourcestructure;
    }

    [DataContract]
    public class ResourceDetailTbl
    {
        [DataMember] public string resourcecode;
        [DataMember] public string resourcedescription;
    }

    /// <summary>One budget row: a WBS assignment and the value of each resource on it.</summary>
    [DataContract]
    public class BudgetTbl
    {
        [DataMember] public string assignment1;
        [DataMember] public string assignment1description;
        [DataMember] public BudgetResourceTbl[] resources;
    }

    [DataContract]
    public class BudgetResourceTbl
    {
        [DataMember] public string resourcecode;
        [DataMember] public decimal value;
    }

    /// <summary>What the service holds: the layout of its data file.</summary>
    [DataContract(Name = "BOEMax")]
    public class BOEMaxData
    {
        [DataMember] public List<ProjectBudget> Budgets = new List<ProjectBudget>();
        [DataMember] public List<ProjectTbl> Projects = new List<ProjectTbl>();
        [DataMember] public List<ResourceStructure> ResourceStructures = new List<ResourceStructure>();
    }

    [DataContract]
    public class ResourceStructure
    {
        [DataMember] public List<ResourceDetailTbl> Details;
        [DataMember] public string Name;
    }

    [DataContract]
    public class ProjectBudget
    {
        [DataMember] public string Project;
        [DataMember] public List<BudgetTbl> Rows;
    }

    [ServiceBehavior(InstanceContextMode = InstanceContextMode.Single)]
    public class ApiDataService : IApiDataService
    {
        public const string DefaultAddress = "http://127.0.0.1:8733/BOEMaxApiSvc";
        private static readonly DataContractSerializer Serializer = new DataContractSerializer(typeof(BOEMaxData));
        private readonly string _dataFile;

        public BOEMaxData Data { get; private set; }

        public ApiDataService(string dataFile)
        {
            _dataFile = dataFile;
            using (var reader = XmlReader.Create(dataFile))
                Data = (BOEMaxData)Serializer.ReadObject(reader);
        }

        /// <summary>Opens the service on the address with the data file; the caller closes the host.</summary>
        public static ServiceHost Start(string dataFile, string address)
        {
            var host = new ServiceHost(new ApiDataService(dataFile));
            host.AddServiceEndpoint(typeof(IApiDataService), new BasicHttpBinding(), address);
            host.Open();
            return host;
        }

        public static void Main(string[] args)
        {
            string dataFile = args.Length > 0 ? args[0] : Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BOEMaxData.xml");
            string address = args.Length > 1 ? args[1] : DefaultAddress;
            ServiceHost host = Start(dataFile, address);
            Console.WriteLine("BOEMax service replacement at {0} on {1}; Enter stops it.", address, dataFile);
            Console.ReadLine();
            host.Close();
        }

        public ProjectTbl[] GetAllProjects(ClientCred clientCred)
        {
            return Data.Projects.ToArray();
        }

        public ProjectTbl[] GetProject(string project, ClientCred clientCred)
        {
            return Data.Projects.Where(p => p.project == project).ToArray();
        }

        public ResourceDetailTbl[] GetResourceDetailsByResourceStructure(string resourceStructure, ClientCred clientCred)
        {
            return Data.ResourceStructures.Where(s => s.Name == resourceStructure).SelectMany(s => s.Details).ToArray();
        }

        public BudgetTbl[] ExportBudget(string project, ClientCred clientCred)
        {
            return Budget(project).Rows.ToArray();
        }

        /// <summary>Each row sent replaces the held row of the same assignment, or is added; the file is saved.</summary>
        public void ImportBudget(string project, BudgetTbl[] budget, ClientCred clientCred)
        {
            List<BudgetTbl> rows = Budget(project).Rows;
            foreach (BudgetTbl row in budget ?? new BudgetTbl[0])
            {
                int at = rows.FindIndex(r => r.assignment1 == row.assignment1);
                if (at < 0)
                    rows.Add(row);
                else
                    rows[at] = row;
            }
            using (var writer = XmlWriter.Create(_dataFile, new XmlWriterSettings { Indent = true }))
                Serializer.WriteObject(writer, Data);
        }

        private ProjectBudget Budget(string project)
        {
            ProjectBudget budget = Data.Budgets.FirstOrDefault(b => b.Project == project);
            if (budget == null)
                throw new FaultException(string.Format("No budget for project '{0}'.", project));
            return budget;
        }
    }
}
