using System;
using System.Collections.Generic;
using System.IO;

namespace LaunchPadUtility
{
    /// <summary>
    /// The inputs and metrics that are life-cycle values, read from two text files with one
    /// "CostObjectInternalName,InternalName" pair a line. A missing file means none.
    /// </summary>
    public class LifeCylcleList
    {
        private readonly HashSet<string> inputs;
        private readonly HashSet<string> metrics;

        public LifeCylcleList(string inputListFile, string metricListFile)
        {
            inputs = ReadList(inputListFile);
            metrics = ReadList(metricListFile);
        }

        public bool IsInputLifeCycle(string coInternalName, string inputInternalName)
        {
            return inputs.Contains(coInternalName + "," + inputInternalName);
        }

        public bool IsMetricLifeCycle(string coInternalName, string metricInternalName)
        {
            return metrics.Contains(coInternalName + "," + metricInternalName);
        }

        private static HashSet<string> ReadList(string fileName)
        {
            var list = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
            if (File.Exists(fileName))
                foreach (string line in File.ReadAllLines(fileName))
                    list.Add(line.Trim());
            return list;
        }
    }
}
