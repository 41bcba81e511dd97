// Data contracts of the BOEMax service that the proxy (ApiDataService.cs) names and the first commit lacks, written
// from their uses: BOEMaxBridge reads BudgetTbl with its resources and ResourceDetailTbl, and sends
// DataTablesSystemModeValue.BOEMax; the other types only appear in operations that no job calls.
namespace BOEMaxInt.svcData {
    using System.Runtime.Serialization;

    [DataContract(Name="BudgetTbl", Namespace="http://schemas.datacontract.org/2004/07/BOEMaxApiSvc")]
    public partial class BudgetTbl : object, IExtensibleDataObject {
        // Keeps the fields the client does not know, so a row exported and imported again loses none of them.
        public ExtensionDataObject ExtensionData { get; set; }
        [DataMember] public string assignment1 { get; set; }
        [DataMember] public string assignment1description { get; set; }
        [DataMember] public BudgetResourceTbl[] resources { get; set; }
    }

    [DataContract(Name="BudgetResourceTbl", Namespace="http://schemas.datacontract.org/2004/07/BOEMaxApiSvc")]
    public partial class BudgetResourceTbl : object, IExtensibleDataObject {
        public ExtensionDataObject ExtensionData { get; set; }
        [DataMember] public string resourcecode { get; set; }
        [DataMember] public decimal value { get; set; }
    }

    [DataContract(Name="ResourceDetailTbl", Namespace="http://schemas.datacontract.org/2004/07/BOEMaxApiSvc")]
    public partial class ResourceDetailTbl : object, IExtensibleDataObject {
        public ExtensionDataObject ExtensionData { get; set; }
        [DataMember] public string resourcecode { get; set; }
        [DataMember] public string resourcedescription { get; set; }
    }

    [DataContract(Name="DataTablesSystemModeValue", Namespace="http://schemas.datacontract.org/2004/07/BOEMaxApiSvc")]
    public enum DataTablesSystemModeValue { [EnumMember] BOEMax }

    [DataContract(Namespace="http://schemas.datacontract.org/2004/07/BOEMaxApiSvc")] public enum DataTablesProgramAccess { }
    [DataContract(Namespace="http://schemas.datacontract.org/2004/07/BOEMaxApiSvc")] public enum ResourceStructureType { }
    [DataContract(Namespace="http://schemas.datacontract.org/2004/07/BOEMaxApiSvc")] public partial class CodeStructureTbl { }
    [DataContract(Namespace="http://schemas.datacontract.org/2004/07/BOEMaxApiSvc")] public partial class CodeDetailTbl { }
    [DataContract(Namespace="http://schemas.datacontract.org/2004/07/BOEMaxApiSvc")] public partial class CodeFieldTbl { }
    [DataContract(Namespace="http://schemas.datacontract.org/2004/07/BOEMaxApiSvc")] public partial class ResourceStructureTbl { }
    [DataContract(Namespace="http://schemas.datacontract.org/2004/07/BOEMaxApiSvc")] public partial class ResourceResultTbl { }
    [DataContract(Namespace="http://schemas.datacontract.org/2004/07/BOEMaxApiSvc")] public partial class ResourceCalculationTbl { }
    [DataContract(Namespace="http://schemas.datacontract.org/2004/07/BOEMaxApiSvc")] public partial class ResourceCERTbl { }
    [DataContract(Namespace="http://schemas.datacontract.org/2004/07/BOEMaxApiSvc")] public partial class ResourceCERResourceTbl { }
    [DataContract(Namespace="http://schemas.datacontract.org/2004/07/BOEMaxApiSvc")] public partial class RateDetailTbl { }
    [DataContract(Namespace="http://schemas.datacontract.org/2004/07/BOEMaxApiSvc")] public partial class CalendarHoursSetTbl { }
    [DataContract(Namespace="http://schemas.datacontract.org/2004/07/BOEMaxApiSvc")] public partial class CalendarHoursSetHoursTbl { }
    [DataContract(Namespace="http://schemas.datacontract.org/2004/07/BOEMaxApiSvc")] public partial class ImportActualsTbl { }
    [DataContract(Namespace="http://schemas.datacontract.org/2004/07/BOEMaxApiSvc")] public partial class ImportForecastTbl { }
}
