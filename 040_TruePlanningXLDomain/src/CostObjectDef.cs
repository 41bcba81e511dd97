/*
 * Holds the definition of a cost object. It keeps identifying strings, a parent number, an
 * optional base name, and lists of inputs, metrics and activities. Inputs and metrics are added
 * without duplicate names. They are then read back as sorted name lists, filtered by visibility,
 * separator and temporal flags, or looked up by name.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace TruePlanningXLDomain
{
    public class CostObjectDef
    {
        /// <summary>
        /// Starts all three lists empty, so the add and query methods work on a new instance
        /// without a null check.
        /// </summary>
        public CostObjectDef()
        {
            myInputs = new List<InputDef>();
            myMetrics = new List<MetricDef>();
            myActs = new List<TPActivity>();
        }

        public string Id { get; set; }
        public string Name { get; set; }
        public string FamilyName { get; set; }
        public string ShortName { get; set; }
        public int Parent { get; set; }
        public string baseCO { get; set; }
        /// <summary>
        /// Both a null and an empty base name count as having none.
        /// </summary>
        public bool HasBaseCostObjectName { get { return !string.IsNullOrEmpty(baseCO); } }
        public List<InputDef> myInputs { get; set; }
        public List<MetricDef> myMetrics { get; set; }
        public List<TPActivity> myActs { get; set; }

        public void AddInput(InputDef inI)
        {
            // Names are compared exactly and case-sensitively; a later input with a name already
            // present is ignored rather than replacing the first.
            if (myInputs.Where(z => z.Name == inI.Name).Count() == 0) //  don't add twice
            {
                InputDef tmp = new InputDef(inI);
                myInputs.Add(tmp);
            }
        }
        public void AddMetric(MetricDef inM)
        {
            if (myMetrics.Where(z => z.Name == inM.Name).Count() == 0) //  don't add twice
            {
                MetricDef tmp = new MetricDef(inM);
                myMetrics.Add(tmp);
            }
        }

        public List<string> GetInputNames()
        {
            // Lists every input with no visibility or separator filter, unlike the decorated list.
            return myInputs.OrderBy(i => i.Name).Select(i => i.Name).ToList<string>();
        }

        /// <summary>
        /// Sorting happens after the suffix is added, so a temporal input "Size" is placed as "Size
        /// - Temporal" among the plain names.
        /// </summary>
        public List<string> GetInputNamesDecorated()
        {
            List<string> ret = new List<string>();
            foreach (InputDef i in myInputs)
            {
                if (i.IsVisible == 1 && i.IsSeperator == 0)
                {
                    string tmp = i.Name;
                    if (i.IsTemporal == 1)
                    {
                        tmp += " - Temporal";
                    }
                    ret.Add(tmp);
                }
            }
            ret.Sort();
            return ret;
        }

        public List<string> GetTemporalInputNames()
        {
            return myInputs.Where(i => i.IsTemporal == 1).OrderBy(i => i.Name).Select(i => i.Name).ToList<string>();
        }

        public List<string> GetMetricNames()
        {
            return myMetrics.Where(i => i.IsVisible == 1 && i.IsSeparator == 0).OrderBy(i => i.Name).Select(i => i.Name).ToList<string>();
        }

        public bool HasInputByName(string inputName)
        {
            // True only for exactly one match, so a name present twice gives false; that can
            // happen if the public list is set or added to directly.
            return myInputs.Where(z => z.Name == inputName).Count() == 1;
        }
        public bool HasMetricByName(string metricName)
        {
            return myMetrics.Where(z => z.Name == metricName).Count() == 1;
        }
        public bool HasMetricByInternalName(string metricInternalName)
        {
            return myMetrics.Where(z => z.InternalName == metricInternalName).Count() == 1;
        }

        public void SortInputsMetricsByName()
        {
            // Assigns new lists, so a caller holding the old list keeps the old order; OrderBy is
            // stable, so ties keep their insertion order.
            myInputs = myInputs.OrderBy(z => z.Name).ToList();
            myMetrics = myMetrics.OrderBy(z => z.Name).ToList();
        }
        public void SortInputsMetricsByDisplayOrder()
        {
            myInputs = myInputs.OrderBy(z => z.DisplayOrder).ToList();
            myMetrics = myMetrics.OrderBy(z => z.DisplayOrder).ToList();
        }
    }
}
