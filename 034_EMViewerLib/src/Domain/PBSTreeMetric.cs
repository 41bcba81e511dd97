/*
 * Holds the same descriptive fields as an input value, without a note: names, a Guid identifier,
 * unit, a value kept as text, and currency, hours and life-cycle flags.
 */
using System;


namespace EMViewerLib.Domain
{
    public class PBSTreeMetric
    {
        public string Name { get; set; }
        public string DefinitionName { get; set; }
        public string InternalName { get; set; }
        public Guid Id { get; set; }
        public string Unit { get; set; }
        public string Value { get; set; }
        public bool IsCurrencyType { get; set; }
        public bool IsHoursType { get; set; }
        public bool IsLifeCycle { get; set; }

        public PBSTreeMetric()
        {
        }
    }
}
