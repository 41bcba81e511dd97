using System;
using System.Collections.Generic;
using System.Linq;
using WeldeMex.Aceit.AceEngine;
using Xunit;

namespace AceEngine.Tests
{
    public class CurveTests
    {
        [Fact]
        public void LearningCurvesFollowTheSlopeAndTheory()
        {
            var buys = new List<LearningCalculator.TimePhasedQuantity> { new LearningCalculator.TimePhasedQuantity(1, 1, 2, 4) };
            // 80% unit curve, 2 units a period: period 1 costs 2 * 100 * 2^-0.322, period 2 2 * 100 * 4^-0.322.
            var unit = LearningCalculator.GetLearningCurve(0, 80, LearningProperties.LearningTheory.UnitTheory, 100, buys, double.NaN, null);
            Assert.Equal(new[] { 1.0, 2.0 }, unit.Select(p => p.Item1));
            Assert.Equal(160, unit[0].Item2, 6);
            Assert.Equal(128, unit[1].Item2, 6);
            // Cumulative theory: the difference of 100 * q^0.678 at 2 and 0, then at 4 and 2.
            var cumulative = LearningCalculator.GetLearningCurve(0, 80, LearningProperties.LearningTheory.CumulativeAverageTheory, 100, buys, double.NaN, null);
            Assert.Equal(160, cumulative[0].Item2, 6);
            Assert.Equal(96, cumulative[1].Item2, 6);
            // A 90% rate slope with a rate quantity of 2 takes 10% off.
            var rated = LearningCalculator.GetLearningCurve(0, 80, LearningProperties.LearningTheory.UnitTheory, 100, buys, 90,
                new Dictionary<int, LearningCalculator.TimePhasedQuantity> { { 1, new LearningCalculator.TimePhasedQuantity(1, 1, 2, 2) } });
            Assert.Equal(144, rated[0].Item2, 6);
            Assert.Equal(100 * Math.Pow(10, Math.Log(0.9 / 0.8, 2)), LearningCalculator.CalculateBrokenT1(10, 100, 90, 80, 1), 9);
        }

        [Fact]
        public void BinnedLearningCostsEachLotNearTheSumOfItsUnits()
        {
            var buys = new List<LearningCalculator.TimePhasedQuantity> { new LearningCalculator.TimePhasedQuantity(1, 1, 1, 1), new LearningCalculator.TimePhasedQuantity(2, 2, 2, 9) };
            var lots = LearningCalculator.GetLearningCurve(0, 80, LearningProperties.LearningTheory.UnitTheory, 100, buys, double.NaN, null, true);
            Assert.Equal(new[] { 1.0, 2.0 }, lots.Select(p => p.Item1));
            double exponent = Math.Log(0.8, 2);
            // Each unit counts from half a unit before to half a unit after its number: within 2% of the units' sum.
            Assert.Equal(100, lots[0].Item2, 2.0);
            Assert.Equal(100 * Enumerable.Range(2, 9).Sum(unit => Math.Pow(unit, exponent)), lots[1].Item2, 1.0);
            // A 100% slope costs every unit T1.
            Assert.Equal(900, LearningCalculator.GetLearningCurve(1, 100, LearningProperties.LearningTheory.UnitTheory, 100, buys.Skip(1).ToList(), double.NaN, null, true)[0].Item2, 6);
        }

        [Fact]
        public void PhasingSharesDifferenceTheCumulativeCurve()
        {
            var beta = BetaCalculator.GetBetaCurve(2020, 2021, Tuple.Create(2.0, 2.0), new List<double> { 2020, 2021 });
            Assert.Equal(new[] { 0.5, 0.5 }, beta.Select(p => Math.Round(p.Item2, 9)));
            var yearly = BetaCalculator.GetBetaCurve(2020, 2023, Tuple.Create(1.0, 1.0), null);
            Assert.Equal(new[] { 0.25, 0.25, 0.25, 0.25 }, yearly.Select(p => Math.Round(p.Item2, 9)));

            // 90% spent by the finish; halfway a Rayleigh curve has spent 1 - 0.1^0.25.
            var weibull = WeibullCalculator.GetWeibullCurve(2020, 2021, WeibullCalculator.RayleighShape, 90, new List<double> { 2020, 2021 });
            Assert.Equal(1 - Math.Pow(0.1, 0.25), weibull[0].Item2, 9);
            Assert.Equal(0.9, weibull.Sum(p => p.Item2), 9);
            Assert.Equal(weibull.Select(p => p.Item2), WeibullCalculator.GetWeibullCurve(2020, 2021, WeibullCalculator.RayleighShape, 90).Select(p => p.Item2));
            Assert.True(WeibullCalculator.IsValidShape(WeibullCalculator.RayleighShape));
            Assert.False(WeibullCalculator.IsValidShape(0));
            Assert.True(WeibullCalculator.IsValidFinishPercentSpent(90));
            Assert.False(WeibullCalculator.IsValidFinishPercentSpent(100));
        }
    }
}
