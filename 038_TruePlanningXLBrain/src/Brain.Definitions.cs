/*
 * Reads definition tables through eb.myTP as ExcelData grids and turns each row into a domain
 * definition: data types, inputs, calculator inputs, cost objects and metrics. Each reader uses
 * only the first grid returned and starts at row 3, so the first three rows are never read. Some
 * readers also stop one row short of RowCnt. Data types are cached in dataTypeList and used to
 * fill DataTypeString on inputs and metrics. GetInputData ties the rest together: it attaches
 * inputs to cost objects, adds a generated Start Date input to each, copies base inputs into
 * parent cost objects, then indexes the result into the sortedInputs field and the cached
 * myInputList.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using TruePlanningXLDAL;
using TruePlanningXLDomain;

namespace TruePlanningXLBrain
{
    public partial class Brain : IBrain
    {
  
        #region Excel Methods

        /// <summary>
        /// Fills dataTypeList once; later calls return at the null check, so the table is read at
        /// most once per instance unless the field is reset elsewhere. Rows run from 3 to RowCnt -
        /// 2, so with RowCnt = 10 rows 3 through 8 are read. Columns 6 to 10 are skipped and column
        /// 11 holds the numeric flag. If GetDataTypes returns an empty list, First() throws.
        /// </summary>
        private void GetDataTypeStrings()
        {
            if (dataTypeList == null)
            {
                List<ExcelData> dl = eb.myTP.GetDataTypes(new List<string>());
                dataTypeList = new List<DataTypeDef>();

                for (int i = 3; i < dl.First().RowCnt - 1; i++)
                {
                    var vt = dl.First().GetCell(i, 0);
                    var sn = dl.First().GetCell(i, 1);
                    var rate = dl.First().GetCell(i, 2);
                    var numer = dl.First().GetCell(i, 3);
                    var denom = dl.First().GetCell(i, 4);
                    var dispName = dl.First().GetCell(i, 5);
                    var numeric = dl.First().GetCell(i, 11);

                    var rate_num = 0;
                    // When a cell is missing or not an integer, such as "yes", TryParse leaves
                    // rate_num at 0, so the flag reads as not set rather than failing the load.
                    Int32.TryParse(rate != null ? rate.ToString() : "", out rate_num);
                    var numeric_num = 0;
                    Int32.TryParse(numeric != null ? numeric.ToString() : "", out numeric_num);

                    var dt = new DataTypeDef()
                    {
                        ValueType = vt != null ? vt.ToString() : "",
                        ShortName = sn != null ? sn.ToString() : "",
                        IsRate = rate_num,
                        Numerator = numer != null ? numer.ToString() : "",
                        Denominator = denom != null ? denom.ToString() : "",
                        DisplayName = dispName != null ? dispName.ToString() : "",
                        IsNumeric = numeric_num
                    };

                    dataTypeList.Add(dt);
                   
                }
            }
        }

        /// <summary>
        /// Looks up the data type whose ValueType equals inType with a case-sensitive string
        /// comparison. It returns the ShortName of the first match, or an empty string when nothing
        /// matches. It loads the table on demand, so callers need not call GetDataTypeStrings
        /// first.
        /// </summary>
        private string GetDataTypeStringValue(string inType)
        {
            if (dataTypeList == null)
                GetDataTypeStrings();

            string strDT = string.Empty;
            var temptypes = dataTypeList.Where(z => z.ValueType == inType);
            if (temptypes.Count() > 0)
                strDT = temptypes.First().ShortName;
            return strDT;
        }

        /// <summary>
        /// Builds and caches the full input list; once myInputList is set, later calls return the
        /// cached list without re-reading any table. As a side effect of the first build, it also
        /// replaces the sortedInputs field.
        /// </summary>
        private List<InputDef> GetInputData()
        {
            

            if(myInputList == null)
            {
                // Loads data types before the input rows are read. GetInputDetails resolves
                // DataTypeString for every row, and GetDataTypeStringValue would otherwise trigger
                // the same load on the first row.
                GetDataTypeStrings();

                var coList = GetCostObjects();
                var inpList = GetInputDetails();
                // sickInputs is keyed by cost-object name plus ShortName and becomes the returned
                // list. sortedInputs is keyed by cost-object name plus Name and is kept as a
                // field. Both use "~!~" as the separator.
                var sickInputs = new SortedDictionary<string, InputDef>();
                sortedInputs = new SortedDictionary<string, InputDef>();

                foreach (var cd in coList)
                {
                    // Input rows belong to a cost object when their ParentId equals the cost
                    // object's Id. Each match is added as a new InputDef constructed from the row.
                    foreach (var ci in inpList.Where(g => g.ParentId == cd.Id)) //Find associated inputs
                        cd.myInputs.Add(new InputDef(ci));

                    // Every cost object gets this generated Start Date input after its table
                    // inputs. Its Id is a new Guid on each build. Its COName, COType and
                    // FamilyName are overwritten later by the stamping loop. DefaultValue is
                    // DateTime.MinValue formatted with ToShortDateString, so its text follows the
                    // current culture.
                    InputDef startDate = new InputDef()
                    {
                        //Start Date
                        COName = cd.Name,
                        COType = "COType",
                        DataType = "DataType",
                        DataTypeString = "DataTypeString",
                        DefaultValue = DateTime.MinValue.ToShortDateString(),
                        Description = "Start Date Description",
                        DisplayName = "Start Date",
                        DisplayOrder = 0,
                        FamilyName = "Family Name",
                        Id = Guid.NewGuid().ToString(),
                        InternalName = "Start Date",
                        IsGlobal = 0,
                        IsRiskInput = 0,
                        IsRiskInverted = 0,
                        IsSeperator = 0,
                        IsTemporal = 0,
                        IsVisible = 1,
                        IsYearly = 0,
                        MaxValue = 1000000,
                        MinValue = 0,
                        Name = "Start Date",
                        NumDecimals = 100,
                        OptimisticValue = 10000.0f,
                        ParentId = cd.Id
                    };
                    cd.myInputs.Add(startDate);
                }
                // Cost objects with Parent == 1 also receive the inputs of the cost object whose
                // Id equals their baseCO, and each inherited input is forced visible. If no cost
                // object has that Id, nothing is added. These inputs come after the object's own
                // inputs and its Start Date input.
                foreach (var cd in coList.Where(c => c.Parent == 1))
                {
                    var pCO = coList.Where(p => p.Id == cd.baseCO);
                    if (pCO.Count() != 0)
                    {
                        // Matches on pCO.First().Id; if several cost objects share that Id, only
                        // the first is used.
                        foreach (var ci in inpList.Where(g => g.ParentId == pCO.First().Id))
                        {
                            var tempIn = new InputDef(ci);
                            tempIn.IsVisible = 1;
                            cd.myInputs.Add(tempIn);
                        }
                    }
                }
                // Stamps every input with its owning cost object's Name (into both COName and
                // COType), FamilyName and ShortName before building keys. This must happen first,
                // because both index keys start with COName.
                foreach (var cd in coList)
                {
                    foreach (var co in cd.myInputs)
                    {
                        co.COName = cd.Name;
                        co.COType = cd.Name;
                        co.FamilyName = cd.FamilyName;
                        co.COInternalName = cd.ShortName;
                        var co_shortname = co.COName + "~!~" + co.ShortName;
                        // On duplicate keys the first input wins and later ones are left out. For
                        // example, if cost object "A" has its own input with ShortName "Qty" and
                        // inherits another "Qty", only the own input is kept under "A~!~Qty",
                        // because own inputs are added first.
                        if (!sickInputs.ContainsKey(co_shortname))
                            sickInputs.Add(co_shortname, co);
                        var co_name = co.COName + "~!~" + co.Name;
                        if (!sortedInputs.ContainsKey(co_name))
                            sortedInputs.Add(co_name, co);
                    }
                }
                
                // The list follows the SortedDictionary key order under the default string
                // comparer, not the order in which inputs were added.
                myInputList = sickInputs.Values.ToList();
            }

            return myInputList;
        }

        /// <summary>
        /// Reads input-definition rows 3 through RowCnt - 2, taking 27 columns by position. Missing
        /// cells become empty strings, and numbers that fail to parse become 0. The ShortName
        /// column fills both ShortName and InternalName.
        /// </summary>
        private List<InputDef> GetInputDetails()
        {
            List<ExcelData> inpDefList = eb.myTP.GetInputDetails(new List<string>());
            List<InputDef> values = new List<InputDef>();
            for (int i = 3; i < inpDefList.First().RowCnt - 1; i++)
            {
                var ParId = inpDefList.First().GetCell(i, 0);
                var Name = inpDefList.First().GetCell(i, 1);
                var IsVisible = inpDefList.First().GetCell(i, 2);
                var DispName = inpDefList.First().GetCell(i, 3);
                var ShortName = inpDefList.First().GetCell(i, 4);
                var DT = inpDefList.First().GetCell(i, 5);
                var defVal = inpDefList.First().GetCell(i, 6);
                var desc = inpDefList.First().GetCell(i, 7);
                var isRiskInput = inpDefList.First().GetCell(i, 8);
                var isRiskInv = inpDefList.First().GetCell(i, 9);
                var isTemp = inpDefList.First().GetCell(i, 10);
                var yearly = inpDefList.First().GetCell(i, 11);
                var MaxV = inpDefList.First().GetCell(i, 12);
                var MinV = inpDefList.First().GetCell(i, 13);
                var numDec = inpDefList.First().GetCell(i, 14);
                var oV = inpDefList.First().GetCell(i, 15);
                var pV = inpDefList.First().GetCell(i, 16);
                var rm = inpDefList.First().GetCell(i, 17);
                var st = inpDefList.First().GetCell(i, 18);
                var us = inpDefList.First().GetCell(i, 19);
                var isSep = inpDefList.First().GetCell(i, 20);
                var id = inpDefList.First().GetCell(i, 21);
                var AZ = inpDefList.First().GetCell(i, 22);
                var isGlob = inpDefList.First().GetCell(i, 23);
                var dispOrder = inpDefList.First().GetCell(i, 24);
                var supRange = inpDefList.First().GetCell(i, 25);
                var hasGen = inpDefList.First().GetCell(i, 26);

                var tempIsVis = 0;
                Int32.TryParse(IsVisible != null ? IsVisible.ToString() : "", out tempIsVis);
                var tempRisk = 0;
                Int32.TryParse(isRiskInput != null ? isRiskInput.ToString() : "", out tempRisk);
                var tempRiskInv = 0;
                Int32.TryParse(isRiskInv != null ? isRiskInv.ToString() : "", out tempRiskInv);
                var tempTemp = 0;
                Int32.TryParse(isTemp != null ? isTemp.ToString() : "", out tempTemp);
                var tempYearly = 0;
                Int32.TryParse(yearly != null ? yearly.ToString() : "", out tempYearly);
                // double.TryParse uses the current culture, so a cell such as "1,5" parses
                // differently depending on the machine's decimal separator; failures leave 0.
                double tempMaxV = 0.0F;
                double.TryParse(MaxV != null ? MaxV.ToString() : "", out tempMaxV);
                double tempMinV = 0.0F;
                double.TryParse(MinV != null ? MinV.ToString() : "", out tempMinV);
                var tempNumDec = 0;
                Int32.TryParse(numDec != null ? numDec.ToString() : "", out tempNumDec);
                double tempOV = 0.0F;
                double.TryParse(oV != null ? oV.ToString() : "", out tempOV);
                double tempPV = 0.0F;
                double.TryParse(pV != null ? pV.ToString() : "", out tempPV);

                var tempIsSep = 0;
                Int32.TryParse(isSep != null ? isSep.ToString() : "", out tempIsSep);
                var tempAZ = 0;
                Int32.TryParse(AZ != null ? AZ.ToString() : "", out tempAZ);
                var tempisGlob = 0;
                Int32.TryParse(isGlob != null ? isGlob.ToString() : "", out tempisGlob);
                var tempdispOrder = 0;
                Int32.TryParse(dispOrder != null ? dispOrder.ToString() : "", out tempdispOrder);
                var tempsupRange = 0;
                Int32.TryParse(supRange != null ? supRange.ToString() : "", out tempsupRange);
                var temphasGen = 0;
                Int32.TryParse(hasGen != null ? hasGen.ToString() : "", out temphasGen);

                var item = new InputDef(){ParentId = ParId != null ? ParId.ToString() : "", 
                    Name = Name != null ? Name.ToString() : "", IsVisible = tempIsVis, 
                    DisplayName = DispName != null ? DispName.ToString() : "", 
                    ShortName = ShortName != null ? ShortName.ToString() : "",
                    InternalName = ShortName != null ? ShortName.ToString() : "", 
                    DataType = DT != null ? DT.ToString() : "",
                    DefaultValue = defVal != null ? defVal.ToString() : "", 
                    Description = desc != null ? desc.ToString() : "", 
                    IsRiskInput = tempRisk, IsRiskInverted = tempRiskInv, 
                    IsTemporal = tempTemp, IsYearly = tempYearly, 
                    MaxValue = tempMaxV, MinValue = tempMinV, 
                    NumDecimals = tempNumDec, OptimisticValue = tempOV,
                    PessimisticValue = tempPV, RiskMethod = rm != null ? rm.ToString() : "", 
                    SpreadTypes = st != null ? st.ToString() : "", 
                    UnitsStr = us != null ? us.ToString() : "", 
                    IsSeperator = tempIsSep, Id = id != null ? id.ToString() : "", 
                    AllowZero = tempAZ, IsGlobal = tempisGlob, 
                    DisplayOrder = tempdispOrder, 
                    SupportRange = tempsupRange, HasGenerator = temphasGen };
                // DataTypeString is the data type's ShortName when DataType matches a ValueType in
                // the data type table, otherwise it is empty.
                item.DataTypeString = GetDataTypeStringValue(item.DataType);
                values.Add(item);
            }
            return values; 
        }

        /// <summary>
        /// Requests the named columns and reads cells by position 0 to 16, in the same order as
        /// includedColumns, so reordering that list shifts every field. Unlike the other readers,
        /// the loop runs to RowCnt, so it also includes the last row.
        /// </summary>
        private List<TPCalculatorInput> GetCalculatorInputDefinitionData()
        {
            List<string> includedColumns = new List<string>
            {
                "Name",
                "ShortName",
                "DataType",
                "HasSelections",
                "MinValue",
                "MaxValue",
                "Units",
                "CalcDefLongName",
                "FamilyName",
                "CODefName",
                "CalcInpDefId",
                "COInputDefName",
                "AllowZero",
                "IsVisible",
                "CalcDefType",
                "SelectionListId",
                "UnitsList"
            };

            List<ExcelData> calcInputs = eb.myTP.GetCalculatorInputDefinitionData(includedColumns);
            List<TPCalculatorInput> calcInputList = new List<TPCalculatorInput>();

            for (int i = 3; i < calcInputs.First().RowCnt; i++)
            {
                var name = calcInputs.First().GetCell(i, 0);
                var shortName = calcInputs.First().GetCell(i, 1);
                var dataType = calcInputs.First().GetCell(i, 2);
                var selectionHardwired = calcInputs.First().GetCell(i, 3);
                var minValue = calcInputs.First().GetCell(i, 4);
                var maxValue = calcInputs.First().GetCell(i, 5);
                var unit = calcInputs.First().GetCell(i, 6);
                var calcNameLong = calcInputs.First().GetCell(i, 7);
                var familyName = calcInputs.First().GetCell(i, 8);
                var localName = calcInputs.First().GetCell(i, 9);
                var calculatorInputId = calcInputs.First().GetCell(i, 10);
                var inputName = calcInputs.First().GetCell(i, 11);
                var allowZero = calcInputs.First().GetCell(i, 12);
                var isVisible = calcInputs.First().GetCell(i, 13);
                var calcDefType = calcInputs.First().GetCell(i, 14);
                var selectionListId = calcInputs.First().GetCell(i, 15);
                var unitsList = calcInputs.First().GetCell(i, 16);

                // The combined ShortName is split on ':'. The text before the first colon becomes
                // the calculator short name and the text after the last colon becomes the local
                // short name, both trimmed. For example, "Calc A : Qty" gives "Calc A" and "Qty".
                // With no colon, both equal the whole trimmed text.
                var calcNameSplit = shortName != null ? shortName.ToString().Split(':').First().Trim() : "";
                var localShortName = shortName != null ? shortName.ToString().Split(':').Last().Trim() : "" ;

                double minVal = 0.0;
                double.TryParse(minValue != null ? minValue.ToString() : "", out minVal);
                double maxVal = 0.0;
                double.TryParse(maxValue != null ? maxValue.ToString() : "", out maxVal);
                var discrete = 0;
                Int32.TryParse(selectionHardwired != null ? selectionHardwired.ToString() : "", out discrete);
                
                var allowZeroValue = 0;
                Int32.TryParse(allowZero != null ? allowZero.ToString() : "", out allowZeroValue);
                var isVisibleValue = 0;
                Int32.TryParse(isVisible != null ? isVisible.ToString() : "", out isVisibleValue);

                // The Guid constructor throws FormatException when an id cell holds text that is
                // not a GUID. An absent cell yields Guid.Empty through new Guid().
                TPCalculatorInput calcInput = new TPCalculatorInput()
                {
                    Name = name != null ? name.ToString() : "",
                    CalculatorInputId = calculatorInputId != null ? new Guid(calculatorInputId.ToString()) : new Guid(),
                    FamilyName = familyName != null ? familyName.ToString() : "",
                    COName = localName != null ? localName.ToString() : "",
                    InputName = inputName != null ? inputName.ToString() : "",
                    CalculatorName = calcNameLong != null ? calcNameLong.ToString() : "",
                    CalculatorShortName = calcNameSplit,
                    CalculatorInputType = dataType != null ? dataType.ToString() : "",
                    CalculatorType = calcDefType != null ? calcDefType.ToString() : "",
                    SelectionListId = selectionListId != null ? new Guid(selectionListId.ToString()) : new Guid(),
                    MinVal = minVal,
                    MaxVal = maxVal,
                    ShortName = localShortName,
                    HasSelection = discrete,
                    AllowZero = allowZeroValue,
                    IsVisible = isVisibleValue,
                    Unit = unit != null ? unit.ToString() : "",
                    UnitsList = unitsList != null ? unitsList.ToString() : ""
                };

                calcInputList.Add(calcInput);
            }

            return calcInputList;
        }

        /// <summary>
        /// Reads cost-object rows 3 through RowCnt - 1. WrapperLink becomes baseCO, which
        /// GetInputData uses to find the cost object whose inputs a parent inherits.
        /// </summary>
        private List<CostObjectDef> GetCostObjects()
        {
            List<string> includedColumns = new List<string>
            {
                "CostObjectDefinitionId",
                "Name",
                "FamilyName",
                "ShortName",
                "WrapperLink",
                "IsParent"
            };

            List<ExcelData> costObjectDataList = eb.myTP.GetCostObjects(includedColumns);
            List<CostObjectDef> costObjects = new List<CostObjectDef>();
            for (int i = 3; i < costObjectDataList.First().RowCnt; i++)
            {
                var coDefId = costObjectDataList.First().GetCell(i, 0);
                var name = costObjectDataList.First().GetCell(i, 1);
                var familyName = costObjectDataList.First().GetCell(i, 2);
                var shortName = costObjectDataList.First().GetCell(i, 3);
                var wrapperLink = costObjectDataList.First().GetCell(i, 4);
                var isParent = costObjectDataList.First().GetCell(i, 5);

                CostObjectDef coDef = new CostObjectDef()
                {
                    Id = coDefId != null ? coDefId.ToString() : "",
                    Name = name != null ? name.ToString() : "",
                    FamilyName = familyName != null ? familyName.ToString() : "",
                    ShortName = shortName != null ? shortName.ToString() : "",
                    baseCO = wrapperLink != null ? wrapperLink.ToString() : "",
                    Parent = isParent != null ? Convert.ToInt32(isParent.ToString()) : 0
                };

                costObjects.Add(coDef);
            }
            return costObjects;
        }
        
        /// <summary>
        /// Reads metric rows 3 through RowCnt - 2 by position, in the same way as GetInputDetails.
        /// It resolves DataTypeString through the data type table and loads that table on demand if
        /// it has not been loaded yet.
        /// </summary>
        private List<MetricDef> GetMetricDetails()
        {
            List<ExcelData> metDefList = eb.myTP.GetMetricDetails(new List<string>());

            List<MetricDef> values = new List<MetricDef>();

            for (int i = 3; i < metDefList.First().RowCnt - 1; i++)
            {
                var Id = metDefList.First().GetCell(i, 0);
                var ParId = metDefList.First().GetCell(i, 1);
                var DT = metDefList.First().GetCell(i, 2);
                var Name = metDefList.First().GetCell(i, 3);
                var ShortName = metDefList.First().GetCell(i, 4);
                var numDec = metDefList.First().GetCell(i, 5);
                var IsVisible = metDefList.First().GetCell(i, 6);
                var isSep = metDefList.First().GetCell(i, 7);
                var dispOrder = metDefList.First().GetCell(i, 8);

                var tempNumDec = 0;
                Int32.TryParse(numDec != null ? numDec.ToString() : "", out tempNumDec);

                var tempIsVis = 0;
                Int32.TryParse(IsVisible != null ? IsVisible.ToString() : "", out tempIsVis);

                var tempIsSep = 0;
                Int32.TryParse(isSep != null ? isSep.ToString() : "", out tempIsSep);

                var tempdispOrder = 0;
                Int32.TryParse(dispOrder != null ? dispOrder.ToString() : "", out tempdispOrder);
                               
                var item = new MetricDef(){ Id = Id != null ? Id.ToString() : "",
                    ParentId = ParId != null ? ParId.ToString() : "", 
                    DataType = DT != null ? DT.ToString() : "", 
                    Name = Name != null ? Name.ToString() : "",
                    ShortName = ShortName != null ? ShortName.ToString() : "",
                    NumDecimals = tempNumDec, IsVisible = tempIsVis, 
                    IsSeparator = tempIsSep, DisplayOrder = tempdispOrder};
                item.DataTypeString = GetDataTypeStringValue(item.DataType);
                values.Add(item);
            }
            return values; 
        }

        /// <summary>
        /// Builds a fixed Estimated Cost metric in code rather than reading it from a table. Id and
        /// ParentId are the empty Guid. DataTypeString and DisplayOrder are left at their defaults
        /// because no lookup is made here.
        /// </summary>
        private MetricDef GetEstCostMetricDef()
        {
            MetricDef estCost = new MetricDef();
            estCost.Id = Guid.Empty.ToString();
            estCost.ParentId = Guid.Empty.ToString();
            estCost.DataType = "9";
            estCost.Name = "Estimated Cost";
            estCost.ShortName = "Estimated Cost";
            estCost.NumDecimals = 5;
            estCost.IsVisible = 1;
            estCost.IsSeparator = 0;
            return estCost;
        }

        /// <summary>
        /// Builds a fixed Labor Requirement metric the same way as GetEstCostMetricDef, differing
        /// only in its DataType and names. It also has empty Guid ids, and its DataTypeString is
        /// not resolved.
        /// </summary>
        private MetricDef GetLaborRequirementMetricDef()
        {
            MetricDef laborReq = new MetricDef();
            laborReq.Id = Guid.Empty.ToString();
            laborReq.ParentId = Guid.Empty.ToString();
            laborReq.DataType = "24";
            laborReq.Name = "Labor Requirement";
            laborReq.ShortName = "Labor Requirement";
            laborReq.NumDecimals = 5;
            laborReq.IsVisible = 1;
            laborReq.IsSeparator = 0;
            return laborReq;
        }
        #endregion  //Excel Methods

    }
}
