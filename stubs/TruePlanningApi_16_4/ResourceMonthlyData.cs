// Plain stand-in of the cost tool's resource monthly data engine ("CProjectResourceMonthlyDataEngine"), the
// server-side view behind the basis-of-estimate program (029): it answers from the project file with one
// grid per data block, each grid holding one JSON document. Only the blocks the project holds are sent:
// "Value" (the PBS and the monthly resource data), "Mapping_<mapping>" (each resource under its mapping
// item; without a mapping, under its cost object), "DirectRates" (each resource's monthly rate: cost per
// hour of labor, 1 for other costs), "BurdenRates" (each resource's yearly rates of every burden input, from the rates it lists as
// <BurdenRate Input= Values="y1 y2 .."/>, else 0)
// "Sensitivity" and "CERSelection" (when cost objects hold <Sensitivity>: its attributes are the sensitivity's
// fields, each <Point input= output= output2=/> one run of the model, <chartConfiguration> the chart's JSON
// design; the current value is the input's value; the project's <Finding ContentId=>json</Finding> are the
// historical data the sensitivities name; "CERSelection" lists per cost object and per definition the items a CER
// can use, its sensitivities' axes, inputs and metrics, and the CER chosen: its first sensitivity's, else its first
// input against its first metric, per definition that of its first cost object with a sensitivity or an input, under the
// mapping item of the cost object, "" without a mapping)
// and "Projectproperties".
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Web.Script.Serialization;
using System.Xml.Linq;

namespace TruePlanningApi_16_4
{
    public class ResourceMonthlyDataSet : JsonDataSet
    {
        public ResourceMonthlyDataSet(ProjectClass project, GridOptionsClass options)
        {
            var pbs = new List<object>();
            var resources = new List<object>();
            var mapping = new List<object>();
            var directRates = new List<object>();
            var burdenRates = new List<XElement>();
            var sensitivities = new List<object>();
            var cerInfo = new List<Dictionary<string, object>>();
            var cerSelections = new List<Dictionary<string, object>>();
            string mappingName = options.GetFeatureValue("MappingName");
            DateTime start = DateTime.MaxValue, end = DateTime.MinValue;
            string firstLevelId = "", firstLevelName = "";
            foreach (CostObjectClass co in project.AllCostObjects)
            {
                string coId = (co.Row + 1).ToString(CultureInfo.InvariantCulture);
                if (co.Level == 1) { firstLevelId = coId; firstLevelName = co.Name; }
                foreach (XElement sensitivity in co.Element.Elements("Sensitivity"))
                    sensitivities.Add(new Dictionary<string, object> { { "CostObjectId", coId }, { "Sensitivity", Sensitivity(co, sensitivity) } });
                foreach (var item in co.Element.Elements("Sensitivity").SelectMany(e => new[] { CERItem(co, (string)e.Attribute("outputName"), (string)e.Attribute("outputShortName")),
                    CERItem(co, (string)e.Attribute("output2Name"), (string)e.Attribute("output2ShortName")) }).Concat(co.Element.Elements("Input").Concat(co.Element.Elements("Metric"))
                    .Select(e => CERItem(co, (string)e.Attribute("Name"), null))).GroupBy(i => i["ItemGroupName"] + ":" + i["ItemName"]).Select(g => g.First()))
                    cerInfo.Add(new Dictionary<string, object>(item) { { "CostObjectId", coId }, { "CostObjectDefinitionName", co.DefinitionName } });
                cerSelections.Add(CERSelection(co, string.IsNullOrEmpty(mappingName) ? "" : coId, coId));
                pbs.Add(new Dictionary<string, object> { { "CostObjectLevel", co.Level }, { "CostObjectName", co.Name }, { "CostObjectOrder", coId }, { "CostObjectDefinitionName", co.DefinitionName } });
                foreach (XElement activity in co.Element.Elements("Activity"))
                {
                    var act = new ElementItem(project, activity);
                    DateTime first = (DateTime?)activity.Attribute("StartDate") ?? new DateTime(DateTime.Today.Year, 1, 1);
                    first = new DateTime(first.Year, first.Month, 1);
                    foreach (XElement resource in activity.Elements("Resource"))
                    {
                        var res = new ElementItem(project, resource);
                        double[] costs = res.EstimatedCostVector.Cast<double>().ToArray();
                        double[] hours = res.LaborRequirementVector.Cast<double>().ToArray();
                        if (costs.Length == 0) costs = new[] { (double)res.EstimatedCost };
                        if (hours.Length < costs.Length) hours = hours.Concat(Enumerable.Repeat(costs.Length == 1 ? res.LaborRequirement : 0, costs.Length - hours.Length)).ToArray();
                        string last = Date(first.AddMonths(costs.Length - 1));
                        string type = (string)resource.Attribute("ResourceType") ?? "Other Cost";
                        if (first < start) start = first;
                        if (first.AddMonths(costs.Length - 1) > end) end = first.AddMonths(costs.Length - 1);
                        directRates.Add(new Dictionary<string, object> { { "ResourceId", res.Id }, { "ResourceName", res.Name }, { "DistributionType", (string)resource.Attribute("DistributionType") ?? "Spread" },
                            { "StartPeriod", Date(first) }, { "Rates", costs.Select((c, i) => type != "Labor" ? 1 : hours[i] > 0 ? c / hours[i] : 0).ToList() } });
                        burdenRates.Add(resource);
                        resources.Add(new Dictionary<string, object> {
                            { "CostObjectId", coId }, { "CostObjectName", co.Name }, { "CostObjectDefinitionName", co.DefinitionName }, { "CostObjectLevel", co.Level },
                            { "ActivityId", act.Id }, { "ActivityName", act.Name }, { "ActivityDefinitionName", ((ActivityDefinition)act).Name }, { "ActivityDescription", (string)activity.Attribute("Description") ?? "" },
                            { "ResourceId", res.Id }, { "ResourceName", res.Name }, { "ResourceDefinitionName", ((ResourceDefinition)res).Name }, { "ResourceDescription", (string)resource.Attribute("Description") ?? "" },
                            { "ResourceType", type }, { "MappingItemId", coId }, { "WorksheetResourceName", (string)resource.Attribute("BurdenPool") ?? "" },
                            { "FirstPeriod", Date(first) }, { "LastPeriod", last },
                            { "Values", costs.Select((c, i) => new Dictionary<string, object> { { "Cost", c }, { "Labor", hours[i] } }).ToList() } });
                        mapping.Add(new Dictionary<string, object> {
                            { "MappingItemId", coId }, { "MappingItemName", co.Name }, { "Indent", co.Level }, { "ResourceId", res.Id }, { "ResourceName", res.Name },
                            { "ResourceType", type }, { "DistributionType", (string)resource.Attribute("DistributionType") ?? "Spread" }, { "ActivityId", act.Id }, { "ActivityName", act.Name },
                            { "CostObjectId", coId }, { "CostObjectName", co.Name }, { "FirstLevelCostObjectId", firstLevelId }, { "FirstLevelCostObjectName", firstLevelName },
                            { "FirstPeriod", Date(first) }, { "LastPeriod", last }, { "PercentageAssigned", 1.0 },
                            { "WorksheetSetName", null }, { "WorksheetCOName", null }, { "WorksheetActName", null }, { "WorksheetResName", null } });
                    }
                }
            }
            var json = new JavaScriptSerializer();
            _grids.Add(new KeyValuePair<string, string>("Value", json.Serialize(new Dictionary<string, object> { { "PBSData", pbs }, { "ResourcesData", resources } })));
            _grids.Add(new KeyValuePair<string, string>("Mapping_" + (string.IsNullOrEmpty(mappingName) ? "PBS" : mappingName), json.Serialize(new Dictionary<string, object> { { "MappingResourceData", mapping } })));
            if (start > end) start = end = new DateTime(DateTime.Today.Year, 1, 1);
            _grids.Add(new KeyValuePair<string, string>("DirectRates", json.Serialize(new Dictionary<string, object> { { "DirectRates", directRates },
                { "StartPeriodYear", start.Year }, { "StartPeriodMonth", start.Month }, { "EndPeriodYear", end.Year }, { "EndPeriodMonth", end.Month } })));
            _grids.Add(new KeyValuePair<string, string>("BurdenRates", json.Serialize(new Dictionary<string, object> { { "BurdenRates", burdenRates.Select(r => BurdenRates(project, r, end.Year - start.Year + 1)).ToList() },
                { "StartPeriodYear", start.Year }, { "EndPeriodYear", end.Year } })));
            if (sensitivities.Count > 0)
            {
                _grids.Add(new KeyValuePair<string, string>("Sensitivity", json.Serialize(new Dictionary<string, object> { { "CostObjects", sensitivities } })));
                _grids.Add(new KeyValuePair<string, string>("CERSelection", json.Serialize(new Dictionary<string, object> {
                    { "CERInfoForCostObjectTypes", cerInfo.GroupBy(i => i["CostObjectDefinitionName"] + ":" + i["ItemGroupName"] + ":" + i["ItemName"]).Select(g => g.First()).ToList() },
                    { "CERInfoForCostObjects", cerInfo }, { "CERSelectionForCostObjects", cerSelections },
                    { "CERSelectionForCostObjectTypes", cerSelections.Where(c => (string)c["InputName"] != "").GroupBy(c => c["CostObjectDefinitionName"]).Select(g => g.FirstOrDefault(c => sensitivities.Cast<Dictionary<string, object>>().Any(x => x["CostObjectId"].Equals(c["CostObjectId"]))) ?? g.First()).ToList() },
                    { "CERSelectionsFindingData", project.Root.Elements("Finding").Select(f => new Dictionary<string, object> { { "FindingContentId", (string)f.Attribute("ContentId") }, { "FindingData", f.Value } }).ToList() } })));
            }
            _grids.Add(new KeyValuePair<string, string>("Projectproperties", json.Serialize(new Dictionary<string, object> { { "ProjectPropertiesProjectType", 0 } })));
        }

        static readonly string[] BurdenInputs = { "Fringe", "Overhead", "Overtime", "Material Burden", "General and Administrative", "Cost of Money", "Fee/Profit" };

        static object BurdenRates(ProjectClass project, XElement resource, int years)
        {
            var res = new ElementItem(project, resource);
            return new Dictionary<string, object> { { "ResourceId", res.Id }, { "WorksheetResourceName", ((ResourceDefinition)res).Name },
                { "Inputs", BurdenInputs.ToDictionary(input => input, input => (object)Enumerable.Range(0, years).Select(y =>
                    ((string)resource.Elements("BurdenRate").FirstOrDefault(b => (string)b.Attribute("Input") == input)?.Attribute("Values") ?? "").Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries)
                    .Select(v => double.Parse(v, CultureInfo.InvariantCulture)).Concat(Enumerable.Repeat(0.0, years)).ElementAt(y)).ToList()) } };
        }

        static string Sensitivity(CostObjectClass co, XElement sensitivity)
        {
            var fields = sensitivity.Attributes().ToDictionary(a => a.Name.LocalName, a => (object)a.Value);
            string inputName = (string)sensitivity.Attribute("inputName");
            double current = (double?)co.Element.Elements("Input").FirstOrDefault(i => (string)i.Attribute("Name") == inputName)?.Attribute("Value") ?? 0;
            fields["inputCostObjectName"] = co.Name;
            fields["currentValue"] = new Dictionary<string, object> { { "value", current }, { "yValue", 0.0 }, { "markerSize", 8 } };
            fields["statisticsPoints"] = new[] { new Dictionary<string, object> { { "name", "Input Current Value" }, { "xValue", current }, { "yValue", 0.0 } } };
            fields["values"] = sensitivity.Elements("Point").Select(p => new Dictionary<string, object> { { "input", (double)p.Attribute("input") },
                { "output", new[] { (double)p.Attribute("output") } }, { "output2", new[] { (double)p.Attribute("output2") } } }).ToList();
            fields["iterations"] = sensitivity.Elements("Point").Count();
            if (sensitivity.Element("chartConfiguration") != null)
                fields["chartConfiguration"] = new JavaScriptSerializer().DeserializeObject(sensitivity.Element("chartConfiguration").Value);
            return new JavaScriptSerializer().Serialize(fields);
        }

        /// <summary>An item a CER can use: an input of the cost object, else one of its metrics.</summary>
        static Dictionary<string, object> CERItem(CostObjectClass co, string name, string shortName)
        {
            string group = name == null ? "" : co.Element.Elements("Input").Any(i => (string)i.Attribute("Name") == name) ? "Inputs" : "Metrics";
            return new Dictionary<string, object> { { "ItemName", name ?? "" }, { "ItemShortName", shortName ?? name ?? "" }, { "ItemGroupName", group }, { "ItemGroupShortName", group } };
        }

        /// <summary>The cost object's CER: that of its first sensitivity, else its first input against its first metric.</summary>
        static Dictionary<string, object> CERSelection(CostObjectClass co, string mappingItemId, string coId)
        {
            XElement s = co.Element.Elements("Sensitivity").FirstOrDefault();
            string input = s != null ? (string)s.Attribute("inputName") : (string)co.Element.Elements("Input").FirstOrDefault()?.Attribute("Name");
            string metric = (string)co.Element.Elements("Metric").FirstOrDefault()?.Attribute("Name");
            var x = s != null ? CERItem(co, (string)s.Attribute("outputName"), (string)s.Attribute("outputShortName")) : CERItem(co, input, null);
            var y = s != null ? CERItem(co, (string)s.Attribute("output2Name"), (string)s.Attribute("output2ShortName")) : CERItem(co, metric, null);
            var selection = new Dictionary<string, object> { { "MappingItemId", mappingItemId }, { "CostObjectId", coId }, { "CostObjectDefinitionName", co.DefinitionName },
                { "CostObjectName", co.Name }, { "InputName", input ?? "" } };
            foreach (string axis in new[] { "X", "Y" })
                foreach (string field in new[] { "ItemName", "ItemShortName", "ItemGroupName", "ItemGroupShortName" })
                    selection[axis + "Axis" + field] = (axis == "X" ? x : y)[field];
            return selection;
        }

        static string Date(DateTime date) => date.ToString("yyyy-MM-ddT00:00:00", CultureInfo.InvariantCulture);
    }

    /// <summary>Read-only grids of one cell each, every cell a JSON document; the grid's name is its column's caption.</summary>
    public class JsonDataSet : DataSet
    {
        protected readonly List<KeyValuePair<string, string>> _grids = new List<KeyValuePair<string, string>>();

        public JsonDataSet() { }
        public JsonDataSet(string name, string json) { _grids.Add(new KeyValuePair<string, string>(name, json)); }

        public int GetDataGridCount() => _grids.Count;
        public int GetRowCount(int gridIndex) => 1;
        public int GetColumnCount(int gridIndex) => 1;
        public string GetGridName(int gridIndex) => _grids[gridIndex].Key;
        public Array GetGrid(int gridIndex) => new object[,] { { 0, 0, _grids[gridIndex].Value } };
        public Array GetColumnDescriptor(int gridIndex) => new object[,] { { _grids[gridIndex].Key } };
        public Array GetRowDescriptor(int gridIndex) => new object[,] { { "", "", 0 } };
        public Value GetValue(int gridIndex, int rowIndex, int columnIndex) => new ValueClass(_grids[gridIndex].Value);
        public void SetString(int gridIndex, GridOptions GridOptions, int rowIndex, int columnIndex, string pVal) => throw new NotSupportedException();
        public void SetValue(int gridIndex, GridOptions GridOptions, int rowIndex, int columnIndex, Value pVal) => throw new NotSupportedException();
        public void SetGrid(int gridIndex, GridOptions GridOptions, Array pVal) => throw new NotSupportedException();
        public void ClearData() { }
        public void ClearDataButKeepThisGrid(string gridName) { }
    }
}
