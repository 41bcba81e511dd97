/*
 * Wraps one row of a native TResults block. The constructor stores the pointer and row index, and
 * every getter passes both to a matching Module1 function and returns its value unchanged. Neither
 * argument is checked here, so the TResults block must stay valid while the instance is used. Each
 * getter calls GC.KeepAlive(this) after its native call, so the instance stays reachable until
 * that call has returned.
 */
using System;

namespace WeldeMex.Aceit.AceEngine
{
	public class LearningCurveData
	{
        /// <summary>
        /// Values run 0 to 10, but GetValue handles only seven of them.
        /// </summary>
        public enum LearningCurveParameter
        {
            EstimateType = 0,
            PriorQuantity = 1,
            BuyQuantity = 2,
            TotalSharedQuantity = 3,
            LearningSlope = 4,
            LearningTheory = 5,
            T1RefCost = 6,
            T1Cost = 7,
            LearningRate = 8,
            LearningRateSlope = 9,
            SharedLearningKeyword = 10
        }

        /// <summary>
        /// Numbering starts at 1, so default(BrokenLearningParameter), which is 0, is not a named
        /// member.
        /// </summary>
        public enum BrokenLearningParameter
        {
            BrokenSlope = 1,
            BrokenLearningLost = 2,
            BrokenDisplacement = 3,
            BrokenCumUnitsAtBreak = 4,
        }

        /// <summary>
        /// These values are cast by number to TResults.TLearnResultType in GetLearningUnitResult,
        /// GetYearAverageUnitCost and GetYearCummulativeAverageUnitCost, so they must keep the same
        /// numbers as that enum.
        /// </summary>
        public enum LearningResultType
        {
            UnitCost = 1,
            AverageUnitCost = 2,
            CummulativeAverageUnitCost = 3
        }


        private int m_Index;
        private unsafe TResults* m_Results;

        /// <summary>
        /// The pointer and row are stored as given, with no null or range check.
        /// </summary>
        public unsafe LearningCurveData(TResults* source_Results, int rowId)
        {
            this.m_Results = source_Results;
            this.m_Index = rowId;
        }

        public unsafe double GetValue(LearningCurveParameter parameter)
        {
            // Each case reads from the native row, then keeps the instance alive before returning
            // the value.
            switch (parameter)
            {
                case LearningCurveParameter.PriorQuantity:
                    {
                        double r = Module1.GetLearningPriorQuantity(this.m_Results, this.m_Index);
                        // KeepAlive keeps this object reachable until the native call has
                        // returned.
                        System.GC.KeepAlive(this);
                        return r;
                    }
                case LearningCurveParameter.TotalSharedQuantity:
                    {
                        // The third argument is always true on this path.
                        double r = Module1.GetLearningTotalSharedQuantity(this.m_Results, this.m_Index, true);
                        System.GC.KeepAlive(this);
                        return r;
                    }
                case LearningCurveParameter.LearningSlope:
                    {
                        double r = Module1.GetLearningCurveSlope(this.m_Results, this.m_Index);
                        System.GC.KeepAlive(this);
                        return r;
                    }
                case LearningCurveParameter.T1RefCost:
                    {
                        double r = Module1.GetLearningT1RefCost(this.m_Results, this.m_Index);
                        System.GC.KeepAlive(this);
                        return r;
                    }
                case LearningCurveParameter.T1Cost:
                    {
                        double r = Module1.GetLearningT1Cost(this.m_Results, this.m_Index);
                        System.GC.KeepAlive(this);
                        return r;
                    }
                case LearningCurveParameter.LearningRate:
                    {
                        double r = Module1.GetLearningRate(this.m_Results, this.m_Index);
                        System.GC.KeepAlive(this);
                        return r;
                    }
                case LearningCurveParameter.LearningRateSlope:
                    {
                        double r = Module1.GetLearningRateSlope(this.m_Results, this.m_Index);
                        System.GC.KeepAlive(this);
                        return r;
                    }
            }
            // EstimateType, BuyQuantity, LearningTheory and SharedLearningKeyword have no case, so
            // they return 0.0, as does any value outside the enum.
            return 0.0;
        }

        public unsafe double GetYearBuyQty(int year)
        {
            // The year is passed through unchanged to the native lookup for this row.
            double r = Module1.GetLearningYearBuyQty(this.m_Results, this.m_Index, year);
            System.GC.KeepAlive(this);
            return r;
        }

        public unsafe bool IsBrokenLearningRow()
        {
            bool r = Module1.IsBrokenLearningRow(this.m_Results, this.m_Index);
            System.GC.KeepAlive(this);
            return r;
        }

        public unsafe int GetNumberLearningBreaks()
        {
            int r = Module1.GetNumberLearningBreaks(this.m_Results, this.m_Index);
            System.GC.KeepAlive(this);
            return r;
        }


        /// <summary>
        /// Makes the same call as GetValue(LearningCurveParameter.PriorQuantity).
        /// </summary>
        public unsafe double GetPriorQuantity()
        {
            double r = Module1.GetLearningPriorQuantity(this.m_Results, this.m_Index);
            System.GC.KeepAlive(this);
            return r;
        }

        /// <param name="UnitNumber">unit number 1...n for cost array and matrix and curves</param>
        /// <param name="Type">identifies the result data the user is requesting</param>
        public unsafe double GetLearningUnitResult(int UnitNumber, LearningCurveData.LearningResultType Type)
        {
            // The cast keeps the number: AverageUnitCost (2) reaches the native side as the
            // TLearnResultType value 2.
            double r = Module1.GetLearningUnitResult(this.m_Results, this.m_Index, UnitNumber, ((TResults.TLearnResultType)(Type)));
            System.GC.KeepAlive(this);
            return r;
        }

        /// <param name="UnitNumber">unit number 1...n</param>
        public unsafe int GetYearForUnit(int UnitNumber)
        {
            int r = Module1.GetLearningYearForUnit(this.m_Results, this.m_Index, UnitNumber);
            System.GC.KeepAlive(this);
            return r;
        }

        /// <param name="UnitNumber">unit number 1...n</param>
        public unsafe int GetBreakForUnit(int UnitNumber)
        {
            int r = Module1.GetLearningBreakForUnit(this.m_Results, this.m_Index, UnitNumber);
            System.GC.KeepAlive(this);
            return r;
        }

        /// <param name="year">year associated with the av unit cost</param>
        public unsafe double GetYearAverageUnitCost(int year)
        {
            // Uses the fixed result type AverageUnitCost (2) with the given year.
            double r = Module1.GetLearningYearResult(this.m_Results, this.m_Index, year, ((TResults.TLearnResultType)(LearningResultType.AverageUnitCost)));
            System.GC.KeepAlive(this);
            return r;
        }

        /// <param name="year">year associated with the cummulative av unit cost</param>
        public unsafe double GetYearCummulativeAverageUnitCost(int year)
        {
            // Same lookup as GetYearAverageUnitCost, but with result type 3.
            double r = Module1.GetLearningYearResult(this.m_Results, this.m_Index, year, ((TResults.TLearnResultType)(LearningResultType.CummulativeAverageUnitCost)));
            System.GC.KeepAlive(this);
            return r;
        }
    }
}
