/*
 * Holds two lists pairing ExcelData with an int; the constructor leaves both null.
 */
using System;
using System.Collections.Generic;

namespace TruePlanningXLDomain
{
    public class DynamicCalculatorInfo
    {
        public List<Tuple<ExcelData, int>> visibleCalcInfoList;
        public List<Tuple<ExcelData, int>> OutputList;

        public DynamicCalculatorInfo()
        {
        }
    }
}
