// The classes of the .tpmap schema version 1.1 (TPWbsV1_1.xsd), for XmlSerializer.
using System.Xml.Serialization;

namespace LaunchPadUtility.XMLSchemaV1_1
{
    public enum TPWbsAssignmentType { CostObject, Global, Activity, Resource }

    public enum TPPbsResourceType { Undefined, Labor, Material, OtherCost }

    [XmlRoot("TPWbs")]
    public class TPWbs
    {
        public string Version = "1.1";
        public string Name;
        public string Id;
        public string CurrencySymbol;
        public TPWbsMasterList WbsMasterList;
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
        public TPWbsElements WbsElements;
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
