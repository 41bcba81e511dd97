/*
 * Computes learning-curve costs, in which unit cost falls by a slope percentage each time
 * cumulative quantity doubles. GetLearningCurve spreads each buy's quantity over its dated periods
 * and returns (date, cost) pairs, optionally summed into bins, or one pair per buy in buy-bin
 * mode. GetTheoreticalLearningCurve returns per-unit costs, and CalculateBrokenT1 rescales the
 * first-unit cost when the slope changes. Costs can also be scaled by a production-rate factor for
 * each column. priorQuantity is carried forward as a running total across buys, so the order of
 * buyQuantities affects every later point.
 */
using System;
using System.Collections.Generic;
using static WeldeMex.Aceit.AceEngine.LearningProperties;

namespace WeldeMex.Aceit.AceEngine
{

    public class LearningCalculator
    {
        /// <summary>
        /// A quantity bought over an inclusive span of date values, keyed by ColumnID; the span
        /// counts as FinishDateValue - StartDateValue + 1 periods.
        /// </summary>
        public class TimePhasedQuantity
        {
            public int ColumnID;
            public double StartDateValue;
            public double FinishDateValue;
            public double Quantity;

            public TimePhasedQuantity(TimePhasedQuantity source)
            {
                ColumnID = source.ColumnID;
                StartDateValue = source.StartDateValue;
                FinishDateValue = source.FinishDateValue;
                Quantity = source.Quantity;
            }

            public TimePhasedQuantity(int columnID, double startDateValue, double finishDateValue, double quantity)
            {
                ColumnID = columnID;
                StartDateValue = startDateValue;
                FinishDateValue = finishDateValue;
                Quantity = quantity;
            }

            public override string ToString()
            {
                return string.Join(", ", ColumnID, StartDateValue, FinishDateValue, Quantity);
            }
        }

        /// <summary>
        /// Returns quantity raised to log2(rateSlope/100). The result is 1 when rateSlope is NaN,
        /// there is no dictionary or entry for the column, or the quantity is NaN. Example:
        /// rateSlope 90 with quantity 2 gives 2^log2(0.9) = 0.9.
        /// </summary>
        private static double CalculateRateFactor(double rateSlope, Dictionary<int, TimePhasedQuantity> rateQuantities, int ColumnID)
        {
            if (!double.IsNaN(rateSlope) && rateQuantities != null && rateQuantities.ContainsKey(ColumnID))
            {
                double quantity = rateQuantities[ColumnID].Quantity;
                if (!double.IsNaN(quantity))
                {
                    double rateFactor = Math.Log(rateSlope / 100.0) / Math.Log(2);
                    return Math.Pow(quantity, rateFactor);
                }
            }
            return 1;
        }

        /// <summary>
        /// Returns breakQuantity^(bOld - bNew) * oldT1 * displacement, with each b =
        /// log2(slope/100). At the break, the new curve's unit cost T1*Q^bNew then equals the old
        /// curve's cost times displacement. Example: oldT1 100, slopes 90 to 80, Q 4, displacement
        /// 1 gives about 126.6, and 126.6*0.64 = 81 = 100*0.81.
        /// </summary>
        public static double CalculateBrokenT1(double breakQuantity, double oldT1, double oldSlope, double newSlope, double displacement)
        {
            double oldEfficiencyFactor = Math.Log(oldSlope / 100) / Math.Log(2);
            double newEfficiencyFactor = Math.Log(newSlope / 100) / Math.Log(2);
            return Math.Pow(breakQuantity, oldEfficiencyFactor - newEfficiencyFactor) * (oldT1 * displacement);
        }

        public static List<Tuple<double, double>> GetLearningCurve(double priorQuantity, double slope, LearningTheory theory, double T1, List<TimePhasedQuantity> buyQuantities, double rateSlope, Dictionary<int, TimePhasedQuantity> rateQuantities, bool useBuyQuantityBins = false, List<Tuple<double, double>> bins = null)
        {
            List<Tuple<double, double>> result = new List<Tuple<double, double>>();
            // Learning exponent b: slope 90 gives about -0.152, so doubling the quantity
            // multiplies unit cost by 0.9, and slope 100 gives 0, which means no learning.
            double learningExponent = Math.Log(slope / 100.0) / Math.Log(2.0);
            if (useBuyQuantityBins)
            {
                // Buy-bin mode emits one point per buy, dated at its finish. The cost comes from
                // GoalSeek.CalculateSavedCost with exponents b and b+1, scaled by T1 and the rate
                // factor. The bins argument is not used here.
                double cumulativeExponent = learningExponent + 1.0;
                foreach (TimePhasedQuantity buyQuantity in buyQuantities)
                {
                    double rateFactor = CalculateRateFactor(rateSlope, rateQuantities, buyQuantity.ColumnID);
                    result.Add(Tuple.Create(buyQuantity.FinishDateValue, GoalSeek.CalculateSavedCost(priorQuantity, buyQuantity.Quantity, learningExponent, cumulativeExponent) * T1 * rateFactor));
                    priorQuantity = buyQuantity.Quantity + priorQuantity;
                }
            }
            else
            {
                foreach (TimePhasedQuantity buyQuantity in buyQuantities)
                {
                    // The span is inclusive: start 10 and finish 12 give 3 periods, so a quantity
                    // of 30 puts 10 in each.
                    double timeIncrement = buyQuantity.FinishDateValue - buyQuantity.StartDateValue + 1;
                    double quantityIncrement = buyQuantity.Quantity / timeIncrement;
                    double rateFactor = CalculateRateFactor(rateSlope, rateQuantities, buyQuantity.ColumnID);
                    for (int i = 1; i <= timeIncrement; i++)
                    {
                        double currentTime = i;
                        if (theory == LearningTheory.UnitTheory)
                        {
                            // Unit theory: the period's cost is the unit cost at the cumulative
                            // quantity reached by the period's end, times the period's quantity,
                            // T1 and the rate factor. Example with prior 0 and 10 per period: the
                            // first point is 10^b*10*T1.
                            result.Add(Tuple.Create(buyQuantity.StartDateValue + currentTime - 1, Math.Pow((currentTime * quantityIncrement) + priorQuantity, learningExponent) * (quantityIncrement * T1) * rateFactor));
                        }
                        else
                        {
                            double cumulativeExponent = learningExponent + 1;
                            // Cumulative theory: the period's cost is the rise in the cumulative
                            // total T1*N^(b+1) from its start to its end. With b = 0 and 10 per
                            // period each point is 10*T1.
                            result.Add(Tuple.Create(buyQuantity.StartDateValue + currentTime - 1, (Math.Pow((currentTime * quantityIncrement) + priorQuantity, cumulativeExponent) - Math.Pow(((i - 1) * quantityIncrement) + priorQuantity, cumulativeExponent)) * T1 * rateFactor));
                        }
                    }
                    priorQuantity = buyQuantity.Quantity + priorQuantity;
                }
                // Sums consecutive period costs until a point's date exactly equals the current
                // bin's Item2, then emits (endpoint, sum). bins must be non-empty because bins[0]
                // is read first. Points after the last endpoint are not emitted.
                if (bins != null)
                {
                    List<Tuple<double, double>> listBins = new List<Tuple<double, double>>();
                    int iBin = 0;
                    double nextBinEndpoint = bins[iBin].Item2;
                    double quantityInBin = 0;
                    foreach (Tuple<double, double> resultTuple in result)
                    {
                        quantityInBin += resultTuple.Item2;
                        if (resultTuple.Item1 == nextBinEndpoint)
                        {
                            listBins.Add(Tuple.Create(nextBinEndpoint, quantityInBin));
                            if (iBin < (bins.Count - 1))
                            {
                                iBin++;
                                quantityInBin = 0;
                                nextBinEndpoint = bins[iBin].Item2;
                            }
                        }
                    }
                    return listBins;
                }
            }
            return result;
        }

        /// <summary>
        /// Returns points for units 1, 2, … up to the whole part of totalBuyQuantity, and none if
        /// the total is below 1. Example with slope 80, T1 100, prior 0 under unit theory: unit 1
        /// gives 100, unit 2 gives 80 and unit 4 gives 64.
        /// </summary>
        public static List<Tuple<double, double>> GetTheoreticalLearningCurve(double priorQuantity, double slope, LearningTheory theory, double T1, double totalBuyQuantity)
        {
            double i;
            int iterator;
            List<Tuple<double, double>> result = new List<Tuple<double, double>>();
            double exponent = Math.Log(slope / 100.0) / Math.Log(2.0);
            iterator = 1;
            if (1 <= totalBuyQuantity)
            {
                i = 1;
                do
                {
                    if (theory == LearningTheory.UnitTheory)
                    {
                        result.Add(Tuple.Create(i, Math.Pow(i + priorQuantity, exponent) * T1));
                    }
                    else
                    {
                        double cumulativeExponent = exponent + 1;
                        // The cumulative total at this unit minus the total at the unit before,
                        // which gives this unit's own cost.
                        result.Add(Tuple.Create(i, (Math.Pow(i + priorQuantity, cumulativeExponent) - Math.Pow(((double)(iterator - 1) + priorQuantity), cumulativeExponent)) * T1));
                    }
                    iterator += 1;
                    // i is the double form of iterator; the two always advance together.
                    i = (double)iterator;
                } while (i <= totalBuyQuantity);
            }
            return result;
        }
    }
}
