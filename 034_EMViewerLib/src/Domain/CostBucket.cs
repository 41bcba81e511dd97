/*
 * Accumulates cost figures for a group: labor and non-labor cost, hours, percents, their TP
 * counterparts, an earliest start date, and optional per-period series keyed by integer.
 * AddCostFromOtherBucket merges another bucket into this one by summing each scalar, keeping the
 * earlier start date and adding series values key by key. The total properties are computed on
 * each read and are not stored.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace EMViewerLib.Domain
{
    public class CostBucket
    {
        public double LaborCost { get; set; }
        public double NonLaborCost { get; set; }
        public double Hours { get; set; }
        public double LaborPercent { get; set; }
        public double NonLaborPercent { get; set; }
        public double TPLaborCost { get; set; }
        public double TPNonLaborCost { get; set; }
        public double TPHours { get; set; }

        public DateTime EarliestStartDate { get; set; }

        /// <summary>
        /// The three series stay null until a merge brings in data for them; the constructor does
        /// not create them.
        /// </summary>
        public SortedDictionary<int, double> LaborOverTime;
        public SortedDictionary<int, double> LaborCostOverTime;
        public SortedDictionary<int, double> NonLaborCostOverTime;

        public CostBucket()
        {
            LaborCost = 0.0;
            NonLaborCost = 0.0;
            Hours = 0.0;
            LaborPercent = 0.0;
            NonLaborPercent = 0.0;
            TPLaborCost = 0.0;
            TPNonLaborCost = 0.0;
            TPHours = 0.0;
            // Starting at the largest date means any real date from a merged bucket replaces it on
            // the first merge.
            EarliestStartDate = DateTime.MaxValue;
        }

        public void AddCostFromOtherBucket(CostBucket inB)
        {
            LaborCost += inB.LaborCost;
            NonLaborCost += inB.NonLaborCost;
            Hours += inB.Hours; 
            // Percents are summed, not averaged: merging 0.4 into 0.3 gives 0.7.
            LaborPercent += inB.LaborPercent;
            NonLaborPercent += inB.NonLaborPercent; 
            TPLaborCost += inB.TPLaborCost; 
            TPNonLaborCost += inB.TPNonLaborCost; 
            TPHours += inB.TPHours;

            // Only a strictly earlier date replaces the current one; an equal date leaves it as
            // is.
            if (DateTime.Compare(inB.EarliestStartDate, this.EarliestStartDate) < 0)
                EarliestStartDate = inB.EarliestStartDate;

            if (inB.LaborOverTime != null)
            {
                // The target dictionary is created only when the source has a series, so a bucket
                // that never receives one keeps null.
                if (this.LaborOverTime == null) LaborOverTime = new SortedDictionary<int, double>();
                foreach (var kvp in inB.LaborOverTime)
                {
                    // Values for the same key are added and new keys copied, e.g. this {1:10}
                    // merged with {1:5, 2:3} becomes {1:15, 2:3}.
                    if (LaborOverTime.Keys.Contains(kvp.Key))
                        LaborOverTime[kvp.Key] += kvp.Value;
                    else
                        LaborOverTime.Add(kvp.Key, kvp.Value);
                }
            }

            if (inB.LaborCostOverTime != null)
            {
                if (this.LaborCostOverTime == null) LaborCostOverTime = new SortedDictionary<int, double>();
                foreach (var kvp in inB.LaborCostOverTime)
                {
                    if (LaborCostOverTime.Keys.Contains(kvp.Key))
                        LaborCostOverTime[kvp.Key] += kvp.Value;
                    else
                        LaborCostOverTime.Add(kvp.Key, kvp.Value);
                }
            }

            if (inB.NonLaborCostOverTime != null )
            {
                if (this.NonLaborCostOverTime == null) NonLaborCostOverTime = new SortedDictionary<int, double>();
                foreach (var kvp in inB.NonLaborCostOverTime)
                {
                    if (NonLaborCostOverTime.Keys.Contains(kvp.Key))
                        NonLaborCostOverTime[kvp.Key] += kvp.Value;
                    else
                        NonLaborCostOverTime.Add(kvp.Key, kvp.Value);
                }
            }

        }

        /// <summary>
        /// Sum of the TP labor and non-labor costs, recomputed whenever read.
        /// </summary>
        public double TPTotalCost  {get{return TPLaborCost + TPNonLaborCost;}}
        public double TotalCost {get { return LaborCost + NonLaborCost; }}
        public double TotalPercent { get { return LaborPercent + NonLaborPercent; } }
    }
}
