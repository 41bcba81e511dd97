/*
 * Plain data holder for one chosen calculator: its order, type, name and path.
 */
using System;

namespace TruePlanningXLDomain
{
    public class CalculatorSelection
    {
        public int Order { get; set; }
        public string Type { get; set; }
        public string Name;
        public string FullPath { get; set; }

    }
}
