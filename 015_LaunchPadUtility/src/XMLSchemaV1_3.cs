// The classes of the .tpmap schema version 1.3 (TPWbsV1_3.xsd), for XmlSerializer.
using System.Xml.Serialization;

namespace LaunchPadUtility.XMLSchemaV1_3
{
    public enum TPWbsLaunchType
    {
        None,
        Undefined,
        AutoLaunch,
        AutoLaunchMap,
        FileOpened,
        FileOpenedInOnly,
        ExternalProductSave,
        Extract,
        PassInTPWBSandPBS,
        PassOutTPWBS,
        PassOutTPWBSandPBS,
        PassOutTPWBSandPBSandPerformOutput
    }

    public enum TPWbsAssignmentType { CostObject, Global, ActivityInstance, ResourceInstance }

    public enum TPPbsResourceType { Undefined, Labor, Material, OtherCost, Unknown }

    [XmlRoot("TPWbs")]
    public class TPWbs
    {
        public string Version = "1.3";
        public string Name;
        public string Id;
        public TPWbsLaunchType LaunchType;
        public string TargetPath;
        public string Command;
        public string CurrencySymbol;
        public TPWbsMasterList WbsMasterList;
        public TPWbsAssignments WbsAssignments;
        public TPPbsCostObjects PBSCostObjects;
    }

    public class TPWbsMasterList
    {
        [XmlElement("WbsElement")] public TPWbsElement[] WbsElement;
    }

    public class TPWbsElements
    {
        [XmlElement("WbsElement")] public TPWbsElement[] WbsElement;
    }

    public class TPWbsElement
    {
        public string Name;
        public string Id;
        public string UniqueId;
        public int Order;
        public int Indent;
        public bool IsParent;
        public double ProvidedCost;
        public TPWbsElementResults WbsResults;
        public TPWbsElements WbsElements;
    }

    public class TPWbsElementResults
    {
        [XmlElement("WbsResult")] public TPWbsElementResult[] WbsResult;
    }

    public class TPWbsElementResult
    {
        public double TotalCost;
        public string StartDate;
        public double LaborRequirement;
        public string LaborRequirementFiscalYear;
        public double LaborCost;
        public string LaborCostFiscalYear;
        public double NonLaborCost;
        public string NonLaborCostFiscalYear;
    }

    public class TPWbsAssignments
    {
        [XmlElement("WbsAssignmentElement")] public TPWbsAssignmentElement[] WbsAssignmentElement;
    }

    public class TPPbsCostObjects
    {
        [XmlElement("CostObject")] public TPPbsCostObject[] CostObject;
    }

    public class TPPbsCostObject
    {
        public string Name;
        public string DefinitionName;
        public string InternalName;
        public string TPId;
        public string UniqueId;
        public int Order;
        public int Indent;
        public string Note;
        public double EstimatedCost;
        public double LaborRequirement;
        public TPPbsInputs Inputs;
        public TPPbsMetrics Metrics;
        public TPPbsActivities Activities;
        public TPPbsCostObjects CostObjects;
    }

    public class TPPbsInputs
    {
        [XmlElement("Input")] public TPPbsInput[] Input;
    }

    public class TPPbsInput
    {
        public string Id;
        public string Name;
        public string InternalName;
        public string Value;
        public string Unit;
        public string Note;
        public bool IsCurrencyType;
        public bool IsHoursType;
    }

    public class TPPbsMetrics
    {
        [XmlElement("Metric")] public TPPbsMetric[] Metric;
    }

    public class TPPbsMetric
    {
        public string Id;
        public string Name;
        public string InternalName;
        public string Value;
        public string Unit;
        public bool IsCurrencyType;
        public bool IsHoursType;
    }

    public class TPPbsActivities
    {
        [XmlElement("Activity")] public TPPbsActivity[] Activity;
    }

    public class TPPbsActivity
    {
        public string Id;
        public string Name;
        public string DefinitionName;
        public string InternalName;
        public string ActivityType;
        public int Order;
        public double EstimatedCost;
        public double EstimatedCostLabor;
        public double LaborRequirement;
        public TPPbsResources Resources;
    }

    public class TPPbsResources
    {
        [XmlElement("Resource")] public TPPbsResource[] Resource;
    }

    public class TPPbsResource
    {
        public string Id;
        public string Name;
        public string DefinitionName;
        public string InternalName;
        public TPPbsResourceType ResourceType;
        public decimal EstimatedCost;
        public string EstimatedCostMonths;
        public decimal LaborRequirement;
        public string LaborRequirementMonths;
        public string StartDate;
        public TPWbsAssignmentElementList AssignmentElementList;
    }

    public class TPWbsAssignmentElementList
    {
        [XmlElement("WbsAssignmentElement")] public TPWbsAssignmentElement[] WbsAssignmentElement;
    }

    public class TPWbsAssignmentElement
    {
        public string WbsElementId;
        public TPWbsAssignmentType Type;
        public double PercentLabor;
        public double PercentNonLabor;
        public double Hours;
    }
}
