/*
 * Models one resource in a PBS tree and how its hours and cost are split across WBS elements, plus
 * small holders for activity details, inputs and project events. A resource keeps its assignments
 * in a dictionary keyed by WBS id. AddAssignment and the copy helpers create, update or remove
 * entries, and the lookup and cost methods read them back against the resource's LaborRequirement
 * and EstimatedCost. Each assignment is either percent-based or carries explicit hours, and the
 * cost methods branch first on whether the resource is Labor and then on that hour flag. Monthly
 * vectors set through the Fill methods are rolled into fiscal-year buckets from StartDate using
 * FiscalMonth, so those values must be set before the spread results are read.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using System.Data;

namespace EMViewerLib.Domain
{
    /// <summary>
    /// One resource with its own labor and cost totals. Its per-WBS split lives in
    /// AssignmentElements, and every cost figure here is a share of LaborRequirement or
    /// EstimatedCost derived from those elements.
    /// </summary>
    public class PBSTreeResource
    {
        public string Name { get; set; }
        public string DefinitionName { get; set; }
        public string InternalName { get; set; }
        public System.Guid Id { get; set; }
        public double LaborRequirement { get; set; }
        public double EstimatedCost { get; set; }
        public PBSTreeResourceType Type { get; set; }
        /// <summary>
        /// Written only by CalcPercentAssigned, so it keeps its last value until that method runs
        /// again after assignments change.
        /// </summary>
        public double PercentLaborAssigned { get; private set; }
        public double PercentNonLaborAssigned { get; private set; }
        /// <summary>
        /// Keyed by WBS element id. Because it is a SortedDictionary, enumeration and GetWbsIds
        /// come back in Guid order, not in WbsElementOrder.
        /// </summary>
        public SortedDictionary<Guid, PbsTreeWbsAssignmentElement> AssignmentElements { get; set; }
        /// <summary>
        /// First month of the fiscal year, compared with calendar months 1 to 12 in GetFiscalYear.
        /// It is left at 0 by the constructor, and with 0 every month counts toward its own
        /// calendar year.
        /// </summary>
        public int FiscalMonth { get; set; }
        public DateTime StartDate { get; set; }
        /// <summary>
        /// Per-month hours starting at StartDate's month. It is replaced as a whole by
        /// FillLaborRateMonths and read by GetSpreadDataInMonthOrder.
        /// </summary>
        public List<double> LaborRequirementMonths { get; private set; }
        /// <summary>
        /// Per-month cost starting at StartDate's month. It is replaced as a whole by
        /// FillEstimatedCostMonths.
        /// </summary>
        public List<double> EstimatedCostMonths { get; private set; }

        /// <summary>
        /// Labor takes the hour-and-labor-cost branches in the cost methods. Every other value,
        /// Undefined included, falls into the non-labor branches, except in CalcPercentAssigned,
        /// where Undefined adds to neither total.
        /// </summary>
        public enum PBSTreeResourceType
        {
            Labor,
            Material,
            OtherCost,
            Undefined
        }

        /// <summary>
        /// May be null. LogMsg checks for null before each use.
        /// </summary>
        IEMVLog myLog;

        /// <summary>
        /// Constructor
        /// </summary>
        public PBSTreeResource(IEMVLog inLog)
        {
            // Starts with zero totals, empty month vectors and no assignments, and the type stays
            // Undefined until SetResourceType or the Type setter is called.
            this.LaborRequirement = 0.0;
            this.EstimatedCost = 0.0;
            this.AssignmentElements = new SortedDictionary<Guid, PbsTreeWbsAssignmentElement>();
            this.Type = PBSTreeResourceType.Undefined;
            this.EstimatedCostMonths = new List<double>();
            this.LaborRequirementMonths = new List<double>();
            this.myLog = inLog;
            LogMsg("PBSTreeResource::ctor", "Super Verbose");
        }

        /// <summary>
        /// Clears all the assignment elements
        /// </summary>
        public void ClearAssignments()
        {
            this.AssignmentElements.Clear();
        }

        /// <summary>
        /// Returns a new list rather than the live key collection, so callers can loop over it
        /// while assignments are read.
        /// </summary>
        public List<Guid> GetWbsIds()
        {
            return this.AssignmentElements.Keys.ToList();
        }

        /// <summary>
        /// Writes the same percent to both the labor and non-labor fields. A percent of 0 or less
        /// removes an existing entry and adds nothing for a new id. For example, percent 25 on a
        /// new id stores an element with 25/25. Passing 0 later for that id deletes it.
        /// </summary>
        public void AddAssignment(Guid wbsId, int wbsOrder, double percent, PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType type, string wbsName)
        {
            // Is the element in the list already?
            if (this.DropAllowedByHierarchy(type, wbsId) == false)
                return;

            // On update, only the percents and type change. The stored name, order and any
            // explicitly specified hours are kept.
            if (this.AssignmentElements.Keys.Contains(wbsId))
            {
                // Percent has a valid value ?
                if (percent > 0.0)
                {
                    this.AssignmentElements[wbsId].PercentLabor = percent;
                    this.AssignmentElements[wbsId].PercentNonLabor = percent;
                    this.AssignmentElements[wbsId].Type = type;
                }
                else
                {
                    // Removal is how a caller clears one WBS assignment; there is no separate
                    // remove method.
                    this.AssignmentElements.Remove(wbsId);
                }
            }
            else
            {
                // Brand new, does it have a value ?
                if (percent > 0.0)
                {
                    PbsTreeWbsAssignmentElement ele = new PbsTreeWbsAssignmentElement();
                    ele.WbsElementId = wbsId;
                    ele.PercentLabor = percent;
                    ele.PercentNonLabor = percent;
                    ele.Type = type;
                    ele.WbsElementName = wbsName;
                    ele.WbsElementOrder = wbsOrder;
                    this.AssignmentElements.Add(wbsId, ele);
                }
            }
        }

        /// <summary>
        /// Same create, update or remove rule as the single-percent overload, but the entry
        /// survives if either percent is positive or if positive hours are given. For example, both
        /// percents 0 with hoursSpecified true and hours 40 still stores an hour-based element.
        /// </summary>
        public void AddAssignment(Guid wbsId, int wbsOrder, PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType type,
             double percentLabor, double percentNonLabor, bool hoursSpecified, double hours, string wbsName)
        {
            // Is the element in the list already?
            if (this.DropAllowedByHierarchy(type, wbsId) == false)
                return;

            if (this.AssignmentElements.Keys.Contains(wbsId))
            {
                // Percent has a valid value ?
                if ((percentLabor > 0.0) || (percentNonLabor > 0.0) || (hoursSpecified && hours > 0.0))
                {
                    // On update the hour state is rewritten as well: given hours replace the old
                    // ones, and otherwise ClearSpecifiedHours drops any earlier hours so the
                    // element falls back to its percents.
                    this.AssignmentElements[wbsId].PercentLabor = percentLabor;
                    this.AssignmentElements[wbsId].PercentNonLabor = percentNonLabor;
                    this.AssignmentElements[wbsId].Type = type;
                    if (hoursSpecified)
                    {
                        this.AssignmentElements[wbsId].SpecifyHours(hours);
                    }
                    else
                    {
                        this.AssignmentElements[wbsId].ClearSpecifiedHours();
                    }
                }
                else
                {
                    this.AssignmentElements.Remove(wbsId);
                }
            }
            else
            {
                // Brand new, does it have a value ?
                if ((percentLabor > 0.0) || (percentNonLabor > 0.0) || (hoursSpecified && hours > 0.0))
                {
                    PbsTreeWbsAssignmentElement ele = new PbsTreeWbsAssignmentElement();
                    ele.WbsElementId = wbsId;
                    ele.PercentLabor = percentLabor;
                    ele.PercentNonLabor = percentNonLabor;
                    // A new element is only marked as hour-based when hours are specified.
                    // Otherwise the constructor leaves HourValueSpecified false.
                    if (hoursSpecified) ele.SpecifyHours(hours);
                    ele.Type = type;
                    ele.WbsElementName = wbsName;
                    ele.WbsElementOrder = wbsOrder;
                    this.AssignmentElements.Add(wbsId, ele);
                }
            }
        }

        /// <summary>
        /// Returns 0 when the id has no assignment.
        /// </summary>
        public double GetPercentLaborForWbsElement(Guid wbsId)
        {
            double retVal = 0.0;
            if (this.AssignmentElements.Keys.Contains(wbsId))
            {
                PbsTreeWbsAssignmentElement element = this.AssignmentElements[wbsId];
                // Hour-specified elements return Hours / LaborRequirement on the same 0–100 scale
                // as the stored percent. A zero requirement gives 0.
                if(element.HourValueSpecified)
                {
                    if(this.LaborRequirement > 0.0)
                    {
                        retVal = element.Hours / this.LaborRequirement * 100.0;
                    }
                }
                else
                {
                    retVal = this.AssignmentElements[wbsId].PercentLabor;
                }
            }

            return retVal;
        }

        /// <summary>
        /// Returns 0 for an unknown id. Hour-based elements are not converted here; the stored
        /// PercentNonLabor is returned as is.
        /// </summary>
        public double GetPercentNonLaborForWbsElement(Guid wbsId)
        {
            double retVal = 0.0;
            if (this.AssignmentElements.Keys.Contains(wbsId))
            {
                retVal = this.AssignmentElements[wbsId].PercentNonLabor;
            }

            return retVal;
        }

        /// <summary>
        /// An empty string means the id is not assigned.
        /// </summary>
        public string GetWbsElementName(Guid wbsId)
        {
            string retVal = string.Empty;
            if (this.AssignmentElements.Keys.Contains(wbsId))
            {
                retVal = this.AssignmentElements[wbsId].WbsElementName;
            }

            return retVal;
        }

        /// <summary>
        /// -1 signals an unassigned id, since stored orders come from callers and can be any int.
        /// </summary>
        public int GetWbsElementOrder(Guid wbsId)
        {
            int retVal = -1;
            if (this.AssignmentElements.Keys.Contains(wbsId))
            {
                retVal = this.AssignmentElements[wbsId].WbsElementOrder;
            }

            return retVal;
        }

        /// <summary>
        /// Sums the labor percents for a Labor resource, or the non-labor percents for Material and
        /// OtherCost, across all elements. Hour-based elements add their stored PercentLabor, not
        /// their hours. For example, two labor elements at 30 and 50 give PercentLaborAssigned 80.
        /// </summary>
        public void CalcPercentAssigned()
        {
            LogMsg("PBSTreeResource::CalcPercentAssigned", "Super Verbose");
            PercentNonLaborAssigned = 0.0;
            PercentLaborAssigned = 0.0;

            foreach( KeyValuePair<Guid,PbsTreeWbsAssignmentElement> kvp in AssignmentElements)
            {
                if(this.Type == PBSTreeResourceType.Labor)
                    PercentLaborAssigned += kvp.Value.PercentLabor;
                else if(this.Type == PBSTreeResourceType.Material || this.Type == PBSTreeResourceType.OtherCost)
                    PercentNonLaborAssigned += kvp.Value.PercentNonLabor;
            }
        }

        /// <summary>
        /// Returns null for an unassigned id, so callers must check before dereferencing.
        /// </summary>
        private PbsTreeWbsAssignmentElement GetAssignment(Guid wbsId)
        {
            if(this.AssignmentElements.Keys.Contains(wbsId) == false)
            {
                return null;
            }
            else
            {
                return this.AssignmentElements[wbsId];
            }
        }

        /// <summary>
        /// Behaves the same as GetAssignment: null when the id is absent.
        /// </summary>
        private PbsTreeWbsAssignmentElement GetAssignmentSafe(Guid wbsId)
        {
            PbsTreeWbsAssignmentElement retVal = null;

            if (this.AssignmentElements.Keys.Contains(wbsId))
                retVal = this.AssignmentElements[wbsId];

            return retVal;
        }

        public void SetResourceType(PBSTreeResourceType rt)
        {
            this.Type = rt;
        }

        /// <summary>
        /// Returns true for every type and id, so each hierarchy check in the add methods lets the
        /// element through.
        /// </summary>
        public bool DropAllowedByHierarchy(PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType type, Guid WbsId)
        {
            return true;
        }
        

        /// <summary>
        /// Adds up the per-element buckets, with yearly spreads included, and then writes this
        /// resource's own totals. Those assignments come after the loop, so they replace whatever
        /// the loop left in the total fields.
        /// </summary>
        public CostBucket GetTotalAndAppliedCost()
        {
            CostBucket toRet = new CostBucket();
            List<Guid> ids = GetWbsIds();
            foreach (Guid id in ids)
            {
                CostBucket ourCB = GetResourceLevelCostDataForWbsElement(id, true);
                toRet.AddCostFromOtherBucket(ourCB);
            }

            // Once we have all the conditional bits out of the way
            // set the total fields
            if (this.Type == PBSTreeResourceType.Labor)
            {
                toRet.TPLaborCost = this.EstimatedCost;
                toRet.TPHours = this.LaborRequirement;
            }
            else
            {
                toRet.TPNonLaborCost = this.EstimatedCost;
            }

            return toRet;
        }

        /// <summary>
        /// Like GetResourceLevelCostDataForWbsElement, but without totals or yearly spreads. Here
        /// the hour share is taken against the caller's activity hours instead of this resource's
        /// LaborRequirement. An unassigned id yields an empty bucket.
        /// </summary>
        public CostBucket GetJustAppliedCostDataForWbsElement(Guid WbsId, double ActLaborHours)
        {
            CostBucket toRet = new CostBucket();
            PbsTreeWbsAssignmentElement e = GetAssignmentSafe(WbsId);
            if (e != null)
            {
                double percent = 0.0;

                // Handle Labor Type
                if (this.Type == PBSTreeResourceType.Labor)
                {
                    if (e.HourValueSpecified)
                    {
                        // When calculating the activity hours for a "Labor" cost type, the percentage 
                        // to apply to the estimated cost should derived relative to the activity's total hours
                        if (ActLaborHours > 0.0)
                        {
                            // For example, 40 specified hours against 160 activity hours gives
                            // 0.25, and with EstimatedCost 8000 the labor cost is 2000. With
                            // ActLaborHours 0 or less, percent stays 0, so cost is 0.
                            percent = e.Hours / ActLaborHours;
                        }

                        // Here percent is already a fraction (0.2), so it is stored as is. The
                        // percent branch below stores a fraction (0.2) in the same field.
                        toRet.LaborPercent = percent;
                        toRet.LaborCost = percent * this.EstimatedCost;
                        // Hours are copied only for resource-instance elements. Other hour-based
                        // elements leave Hours at the bucket's default.
                        if (e.Type == PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.ResourceInstance)
                            toRet.Hours = e.Hours;
                    }
                    else
                    {
                        percent = e.PercentLabor;
                        percent = percent / 100.0;

                        toRet.LaborPercent = percent;
                        toRet.LaborCost = percent * this.EstimatedCost;
                        // For example, PercentLabor 30 with LaborRequirement 200 gives 60 hours.
                        toRet.Hours = percent * this.LaborRequirement;
                    }
                }
                // Non Labor
                else
                {
                    // it has an assignment to THIS activity
                    percent = e.PercentNonLabor;
                    percent = percent / 100.0;
                    // Every non-Labor type, Undefined included, takes this branch. For example,
                    // PercentNonLabor 10 with EstimatedCost 5000 gives 500.
                    toRet.NonLaborCost = percent * this.EstimatedCost;
                }
            }

            return toRet;
        }

        /// <summary>
        /// Calculates the total hours explicitly defined at the activity instance and resource instance levels
        /// Used to determine "unhandled" hours not explicitly defined at the WBS level for use calculating
        /// "global" portion aggregations in other subroutines.
        /// </summary>
        /// <returns></returns>
        public double GetTotalSpecifiedHoursAssignedToActivity()
        {
            double totalSpecifiedHours = 0.0;
            List<Guid> ids = GetWbsIds();
            foreach (Guid id in ids)
            {
                PbsTreeWbsAssignmentElement ele = GetAssignment(id);
                if (ele != null)
                {
                    // Only activity-instance elements with explicit hours count. Resource-instance
                    // hours and percent-based elements are left out of this total.
                    if (ele.Type == PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.ActivityInstance)
                    {
                        if (ele.HourValueSpecified)
                        {
                            totalSpecifiedHours += ele.Hours;
                        }
                    }
                }
            }
            return totalSpecifiedHours;
        }

        /// <summary>
        /// Gets the hours applied to the aggregated activity hours instantiated of the resource pool assigned to a "Labor" or "Resource" type assignment element
        /// </summary>
        /// <param name="wbsId"></param>
        /// <returns></returns>
        public double GetSpecifiedHoursAssignedToActivityForWbsAssignment(Guid wbsId, double totalActHours)
        {
            // Avoid divide by zero
            if (totalActHours <= 0.0)
                return 0.0;

            // Unassigned ids and element types other than ActivityInstance and ResourceInstance
            // return 0.
            double appliedHours = 0.0;
            
            // calculated aggregation factor - translate hours between activity instance and resource instance specified representations
            PbsTreeWbsAssignmentElement ele = GetAssignment(wbsId);
            if (ele != null)
            {
                if (ele.Type == PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.ActivityInstance ||
                    ele.Type == PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.ResourceInstance)
                {
                    if (ele.HourValueSpecified)
                    {
                        // Scales activity-level hours to this resource's share. For example,
                        // LaborRequirement 100 against totalActHours 400 gives 0.25, so 80
                        // activity-instance hours apply as 20.
                        double hourMultiplier = this.LaborRequirement / totalActHours;

                        // explicitly specified at the activity instance level - this is the hours amount defined
                        if (ele.Type == PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.ActivityInstance)
                        {
                            appliedHours = ele.Hours * hourMultiplier;
                        }
                        // explicitly specified at the resource instance level - keep the specified hours
                        else
                        {
                            // Resource-instance hours already describe this resource, so they are
                            // returned without scaling.
                            appliedHours = ele.Hours;
                        }
                    }
                    else
                    {
                        // Percent-based elements take their share of LaborRequirement. For
                        // example, 30 percent of 100 gives 30 hours.
                        appliedHours = this.LaborRequirement * (ele.PercentLabor / 100.0);
                    }
                }
            }

            return appliedHours;
        }

        /// <summary>
        /// Multiplies each monthly value by the fraction and adds it to the fiscal year of that
        /// month, stepping forward one calendar month per entry from StartDate. For example, with
        /// StartDate in November 2023, FiscalMonth 10, values 10, 20 and 30, and fraction 0.5, all
        /// three months fall in FY 2024, which totals 30. An empty vector gives an empty result.
        /// </summary>
        public SortedDictionary<int, double> GetSpreadDataInMonthOrder(double inPercent, List<double> vectorData)
        {
            double percent = inPercent;
            int iMonth = this.StartDate.Month;
            int iYear = this.StartDate.Year;
            int whichFY = 0;
            SortedDictionary<int, double> rv = new SortedDictionary<int, double>();
            foreach (double value in vectorData)
            {

                // Correct FY assignment
                whichFY = GetFiscalYear(iMonth, iYear);

                // Several months share one fiscal year, so the bucket is created on first use and
                // added to afterwards.
                if (!rv.Keys.Contains(whichFY))
                    rv.Add(whichFY, 0.0);

                rv[whichFY] += value * percent;
                // The month counter wraps at calendar December to keep the year correct for
                // GetFiscalYear. The fiscal boundary is applied inside that call.
                iMonth++;
                if (iMonth > 12)
                {
                    iMonth = 1;
                    iYear++;
                }
            }
            return rv;
        }


        /// <summary>
        /// Starts in the fiscal year of StartDate and closes a bucket each time the month counter
        /// passes December, regardless of FiscalMonth. For example, starting in November with three
        /// values, the first two go to the starting year and the third to the next. An empty vector
        /// still yields one entry holding 0.
        /// </summary>
        public SortedDictionary<int, double> GetSpreadDataInMonthOrderOrig(double inPercent, List<double> vectorData)
        {
            double percent = inPercent;
            // The counter starts one month early because it is incremented before each value is
            // added.
            int iMonth = this.StartDate.Month - 1;
            int fiscalYear = this.GetFiscalYear();
            double fiscalYearRunningTotalCost = 0.0;
            SortedDictionary<int, double> rv = new SortedDictionary<int, double>();
            foreach (double value in vectorData)
            {
                iMonth++;
                if (iMonth > 12)
                {
                    iMonth = 1;
                    // The fiscal year rises by one at each wrap, so every Add uses a new key and
                    // cannot collide.
                    rv.Add(fiscalYear, fiscalYearRunningTotalCost);
                    fiscalYear++;
                    fiscalYearRunningTotalCost = 0.0;
                }

                fiscalYearRunningTotalCost += value * percent;
            }
            // Last FY
            rv.Add(fiscalYear, fiscalYearRunningTotalCost);

            return rv;
        }

        /// <summary>
        /// Builds the full bucket for one element: totals, start date, share, hours, costs and,
        /// when incYears is true, fiscal-year spreads. Percent fields here are on the 0 to 100
        /// scale. An unassigned id still returns totals and start date with no applied values.
        /// </summary>
        public CostBucket GetResourceLevelCostDataForWbsElement(Guid WbsId, bool incYears = true)
        {
            CostBucket toRet = new CostBucket();
            PbsTreeWbsAssignmentElement e = GetAssignmentSafe(WbsId);
            if (e != null)
            {
                double percent = 0.0;

                // Handle Labor Type
                if (this.Type == PBSTreeResourceType.Labor)
                {
                    if (e.HourValueSpecified)
                    {
                        toRet.EarliestStartDate = this.StartDate;
                        toRet.TPHours = this.LaborRequirement;
                        toRet.TPLaborCost = this.EstimatedCost;
                        toRet.Hours = e.Hours;
                        // With LaborRequirement 0, the share stays 0, LaborPercent and
                        // LaborOverTime are left unset, and the cost below comes out 0. For
                        // example, 50 hours of 200 gives 0.25 and LaborPercent 25.
                        if (this.LaborRequirement > 0.0)
                        {
                            percent = e.Hours / this.LaborRequirement;
                            toRet.LaborPercent = percent * 100.0;
                            if (incYears)
                            {
                                toRet.LaborOverTime = this.GetSpreadDataInMonthOrder(percent, this.LaborRequirementMonths);
                            }

                        }

                        // In the hour branch, labor cost is filled only when incYears is true. The
                        // percent branch below always fills it.
                        if (incYears)
                        {
                            toRet.LaborCost = percent * this.EstimatedCost;
                            toRet.LaborCostOverTime = this.GetSpreadDataInMonthOrder(percent, this.EstimatedCostMonths);
                        }
                    }
                    else
                    {
                        toRet.EarliestStartDate = this.StartDate;
                        toRet.TPHours = this.LaborRequirement;
                        toRet.TPLaborCost = this.EstimatedCost;

                        // The stored percent stays on 0 to 100 for display, while the local copy
                        // is turned into a fraction for the cost and hour math.
                        toRet.LaborPercent = e.PercentLabor;
                        percent = e.PercentLabor;
                        percent = percent / 100.0;

                        toRet.LaborCost = percent * this.EstimatedCost;
                        toRet.Hours = percent * this.LaborRequirement;
                        if (incYears)
                        {
                            toRet.LaborOverTime = this.GetSpreadDataInMonthOrder(percent, this.LaborRequirementMonths);
                            toRet.LaborCostOverTime = this.GetSpreadDataInMonthOrder(percent, this.EstimatedCostMonths);
                        }
                    }
                }
                // Non Labor
                else
                {
                    toRet.EarliestStartDate = this.StartDate;
                    toRet.TPNonLaborCost = this.EstimatedCost;

                    // it has an assignment to THIS activity
                    toRet.NonLaborPercent = e.PercentNonLabor;
                    percent = e.PercentNonLabor;
                    percent = percent / 100.0;
                    toRet.NonLaborCost = percent * this.EstimatedCost;
                    if (incYears)
                        toRet.NonLaborCostOverTime = this.GetSpreadDataInMonthOrder(percent, this.EstimatedCostMonths);
                }
            }
            else
            {
                // With no assignment, only the resource totals are reported, so callers can still
                // sum totals per resource.
                toRet.EarliestStartDate = this.StartDate;
                if (this.Type == PBSTreeResourceType.Labor)
                {
                    toRet.TPHours = this.LaborRequirement;
                    toRet.TPLaborCost = this.EstimatedCost;
                }
                else
                {
                    toRet.TPNonLaborCost = this.EstimatedCost;
                }
            }

            return toRet;
        }

        /// <summary>
        /// Adds this resource's Global elements to a map shared by the caller. If a key is already
        /// present, the first element stored for it is kept and later ones are skipped.
        /// </summary>
        public void GetGenericAssignments(ref SortedDictionary<string, PbsTreeWbsAssignmentElement> data, string parentDefType)
        {
            List<Guid> ids = this.GetWbsIds();
            foreach (Guid localId in ids)
            {
                PbsTreeWbsAssignmentElement ele = GetAssignment(localId);
                // GetAssignment cannot return null here because the ids come from the dictionary's
                // own keys.
                if (ele.Type == PbsTreeWbsAssignmentElement.PbsTreeWbsAssignmentElementType.Global)
                {
                    // The key joins parent type, resource name, WBS id and WBS name with Utility's
                    // delimiter, so the same WBS element under different resources or parents
                    // stays separate.
                    string combo = parentDefType + Utility.GetDelimiter() + this.Name + Utility.GetDelimiter() + ele.WbsElementId.ToString() + Utility.GetDelimiter() + ele.WbsElementName;
                    if (!data.Keys.Contains(combo))
                    {
                        data.Add(combo, ele);
                    }
                }
            }
        }

        /// <summary>
        /// Currently just the resource name.
        /// </summary>
        public string GetToolTip()
        {
            string rv = this.Name;

            return rv;
        }

        /// <summary>
        /// Builds a five-column grid: two header rows, an Assignments section with three rows per
        /// element, then a Resources section with one totals row. All cells are strings.
        /// </summary>
        public DataTable GetUsageInfo()
        {
            DataTable dtToRet = new DataTable();
            dtToRet.Columns.Add("One");
            dtToRet.Columns.Add("Two");
            dtToRet.Columns.Add("Three");
            dtToRet.Columns.Add("Four");
            dtToRet.Columns.Add("Five");

            // hierarchical header
            string[] s = { "", "", "Labor", "", "Non Labor" };
            // The labels sit in the third and fifth columns so they line up over Labor Cost/Hours
            // and Non Labor Cost in the next row.
            dtToRet.Rows.Add(s);
            // Column headers
            string[] s2 = { "", "", "Cost", "Hours", "Cost"};
            dtToRet.Rows.Add(s2);
            // Row Header
            string[] s3 = { "Assignments", "", "", "", "" };
            dtToRet.Rows.Add(s3);

            // Each inner list must have five entries to match the column count.
            List<List<string>> lrows = this.GetWBSContextMenuData();
            foreach (List<string> row in lrows)
            {
                dtToRet.Rows.Add(row.ToArray());
            }

            string[] s4 = { "Resources", "", "", "", "" };
            dtToRet.Rows.Add(s4);
            List<List<string>> lrrows = this.GetResourceContextMenuData();
            foreach (List<string> row in lrrows)
            {
                dtToRet.Rows.Add(row.ToArray());
            }

            return dtToRet;
        }

        /// <summary>
        /// Lists assigned elements in WbsElementOrder using per-element buckets without yearly
        /// spreads. Each element yields a name row, a data row and a blank separator.
        /// </summary>
        private List<List<string>> GetWBSContextMenuData()
        {

            // Blank row for moving between WBS elements
            List<string> blankRow = new List<string>() { "", "", "", "", "" };

            SortedDictionary<int, PbsTreeWbsAssignmentElement> orderedAssignments = new SortedDictionary<int, PbsTreeWbsAssignmentElement>();
            foreach (KeyValuePair<Guid, PbsTreeWbsAssignmentElement> kvp in this.AssignmentElements)
            {
                int iWbsElementOrder = this.GetWbsElementOrder(kvp.Key);
                // Indexing by order means two elements with the same order overwrite each other,
                // and only the last one enumerated is shown.
                orderedAssignments[iWbsElementOrder] = kvp.Value;    
            }

            List<List<string>> toRet = new List<List<string>>();
            foreach (KeyValuePair<int, PbsTreeWbsAssignmentElement> kvp in orderedAssignments)
            {
                CostBucket C = this.GetResourceLevelCostDataForWbsElement(kvp.Value.WbsElementId);

                // So, this may be somewhat confusing, OOTB TP does not like to show first level children for a parent node.
                // I looked around for a way to "expand" the child and there wasn't one. So I decided to show the actual WBS activity,
                // just populating it with the only child's items. 
                // So, right now, this is ALWAYS going to be a 2 to 1 ratio of Activity to Resources

                // Row Header
                List<string> gotoInfo = new List<string>() { kvp.Value.WbsElementName, "", "", "", "" };
                // Each element takes exactly one name row followed by this resource's data row.
                toRet.Add(gotoInfo);
                // Row Data

                string LaborCost = Math.Round(C.LaborCost, 0).ToString("N0") + " (" + Math.Round(C.LaborPercent, 2).ToString("N2") + "%)";
                // Costs are rounded to whole units and percents to two places. For example, a cost
                // of 1234.6 at 12.3456 percent shows as "1,235 (12.35%)" in an en-US culture.
                string NonLaborCost = Math.Round(C.NonLaborCost, 0).ToString("N0") + " (" + Math.Round(C.NonLaborPercent, 2).ToString("N2") + "%)";
                // Hours keep four decimals, unlike the totals row, which shows six.
                string strHours = C.Hours.ToString("N4");

                String Resource = "   " + this.Name;
                List<string> rowInfo = new List<string>() { "", Resource, LaborCost, strHours, NonLaborCost };
                toRet.Add(rowInfo);

                // The same blank list is added each time. DataTable.Rows.Add takes the values from
                // the array, so the sharing has no visible effect.
                toRet.Add(blankRow);
            }

            return toRet;
        }

        /// <summary>
        /// One row with this resource's total labor cost, hours and non-labor cost, aligned to the
        /// five columns used by GetUsageInfo.
        /// </summary>
        public List<List<string>> GetResourceContextMenuData()
        {
            List<List<string>> toRet = new List<List<string>>();
            CostBucket C = this.GetTotalAndAppliedCost();
            string LaborCost = Math.Round(C.TPLaborCost, 0).ToString("N0");
            string NonLaborCost = Math.Round(C.TPNonLaborCost, 0).ToString("N0");

            // Headers
            List<string> headerInfo = new List<string>() { "", this.Name, LaborCost, C.TPHours.ToString("N6"), NonLaborCost };
            // For a Labor resource the non-labor cell shows the bucket's default, and for other
            // types the labor cells do, since GetTotalAndAppliedCost sets only one side.
            toRet.Add(headerInfo);

            return toRet;
        }

        /// <summary>
        /// Copies the values into a new list, so later changes to the caller's list do not reach
        /// this resource.
        /// </summary>
        public void FillLaborRateMonths(List<double> inData)
        {
            this.LaborRequirementMonths = new List<double>();
            foreach(double d in inData)
                this.LaborRequirementMonths.Add(d);
        }

        /// <summary>
        /// Copies into a fresh list so the caller keeps ownership of its own list.
        /// </summary>
        public void FillEstimatedCostMonths(List<double> inData)
        {
            this.EstimatedCostMonths = new List<double>();
            foreach (double d in inData)
                this.EstimatedCostMonths.Add(d);
        }

        /// <summary>
        /// Fiscal year of StartDate. It matches GetFiscalYear(month, year) called with StartDate's
        /// month and year.
        /// </summary>
        private int GetFiscalYear()
        {
            int iMonth = this.StartDate.Month;
            int iYear = this.StartDate.Year;
            int wrapMonth = 7;
            int toRet = 0;
            int yearBase = this.FiscalMonth;

            // A FiscalMonth below 7 labels the year by its starting calendar year, and from 7 on
            // by its ending year. For example, with FiscalMonth 10, November 2023 is FY 2024 and
            // March 2023 is FY 2023. With FiscalMonth 4, May 2023 is FY 2023 and February 2023 is
            // FY 2022.
            if (iMonth >= yearBase && yearBase < wrapMonth)
                toRet = iYear;
            else if (iMonth >= yearBase && !(yearBase < wrapMonth))
                toRet = iYear + 1;
            else if (iMonth < yearBase && yearBase < wrapMonth)
                toRet = iYear - 1;
            else if (iMonth < yearBase && !(yearBase < wrapMonth))
                toRet = iYear;

            return toRet;
        }

        /// <summary>
        /// Same rule as the parameterless overload, for any month and year. It is used while
        /// stepping through the monthly vectors.
        /// </summary>
        private int GetFiscalYear(int month, int year)
        {
            int wrapMonth = 7;
            int toRet = 0;
            int yearBase = this.FiscalMonth;

            if (month >= yearBase && yearBase < wrapMonth)
                toRet = year;
            else if (month >= yearBase && !(yearBase < wrapMonth))
                toRet = year + 1;
            else if (month < yearBase && yearBase < wrapMonth)
                toRet = year - 1;
            else if (month < yearBase && !(yearBase < wrapMonth))
                toRet = year;

            return toRet;
        }

        /// <summary>
        /// Adds order-to-id pairs into the caller's map. When an order is already present, the
        /// first id stored for it is kept.
        /// </summary>
        public void BuildWbsMap(ref SortedDictionary<int, Guid> data)
        {
            foreach (KeyValuePair<Guid, PbsTreeWbsAssignmentElement> kvp in this.AssignmentElements)
            {
                // Checking first avoids the exception that Add would throw on a duplicate key.
                if (!data.Keys.Contains(kvp.Value.WbsElementOrder))
                {
                    data.Add(kvp.Value.WbsElementOrder, kvp.Value.WbsElementId);
                }
            }
        }

        /// <summary>
        /// Adds one bucket entry per assignment, tagged with the activity and this resource, so the
        /// assignments can be replayed onto another resource.
        /// </summary>
        public void WbsCopyGetPbsAssignments(Guid ActId, string ActName, ref WbsCopyBucket bucket)
        {
            foreach(KeyValuePair<Guid, PbsTreeWbsAssignmentElement> kvp in this.AssignmentElements)
            {
                WbsCopyBucketAssignmentElement ele = new WbsCopyBucketAssignmentElement();
                ele.ActivityId = ActId;
                ele.ActivyName = ActName;
                ele.ResourceId = this.Id;
                ele.ResourceName = this.Name;
                // This stores a reference to the live element, not a copy. Later edits to this
                // resource's assignment show through the bucket.
                ele.element = kvp.Value;
                bucket.elementList.Add(ele);
            }
        }

        /// <summary>
        /// Rebuilds an element from a copied one, keeping its hours, percents and type but giving
        /// it the target id, name and order. An existing entry for that id is replaced outright,
        /// with no percent-or-remove rule as in AddAssignment.
        /// </summary>
        public void AddAssignmentByWbsCostBucketAssignmentElement(WbsCopyBucketAssignmentElement element, Guid Id, string Name, int order)
        {
            PbsTreeWbsAssignmentElement e = new PbsTreeWbsAssignmentElement();
            if (element.element.HourValueSpecified)
                e.SpecifyHours(element.element.Hours);
            e.PercentLabor = element.element.PercentLabor;
            e.PercentNonLabor = element.element.PercentNonLabor;
            e.Type = element.element.Type;
            e.WbsElementId = Id;
            e.WbsElementName = Name;
            e.WbsElementOrder = order;

            // This method is "brute force" insert - however, we can only add in elements if the hierarchy rules allow
            if (this.DropAllowedByHierarchy(e.Type, Id))
            {
                // This branch replaces or adds the entry without checking the element's values, so
                // a copied element whose percents are zero is still stored.
                if (this.AssignmentElements.Keys.Contains(e.WbsElementId))
                    this.AssignmentElements[e.WbsElementId] = e;
                else
                    this.AssignmentElements.Add(e.WbsElementId, e);
            }
        }

        /// <summary>
        /// Logging is optional. A null log just drops the message.
        /// </summary>
        private void LogMsg(string msg, string detailLevel)
        {
            if (this.myLog != null)
                this.myLog.AddMessage(msg, detailLevel);
        }
    } // end class

    /// <summary>
    /// One resource-to-WBS assignment. It holds either percent shares or explicit hours, and the
    /// hour flag decides which one the cost methods use.
    /// </summary>
    public class PbsTreeWbsAssignmentElement
    {
        public Guid WbsElementId { get; set; }
        public double PercentLabor { get; set; }
        public double PercentNonLabor { get; set; }
        /// <summary>
        /// Set only through SpecifyHours and ClearSpecifiedHours, so the flag and Hours always
        /// change together.
        /// </summary>
        public bool HourValueSpecified { get; private set; }
        public double Hours { get; private set; }
        public PbsTreeWbsAssignmentElementType Type { get; set; }
        public string WbsElementName { get; set; }
        public int WbsElementOrder { get; set; }

        public enum PbsTreeWbsAssignmentElementType
        {
            Undefined,
            Global,
            CostObject,
            ActivityInstance,
            ResourceInstance
        }

        public PbsTreeWbsAssignmentElement()
        {
            this.HourValueSpecified = false;
            this.Hours = 0.0;
        }

        /// <summary>
        /// Any value is accepted, including 0 or negative, and marks the element as hour-based.
        /// </summary>
        public void SpecifyHours(double h)
        {
            this.HourValueSpecified = true;
            this.Hours = h;
        }

        /// <summary>
        /// Restores the percent-based state, with Hours back at 0.
        /// </summary>
        public void ClearSpecifiedHours()
        {
            this.HourValueSpecified = false;
            this.Hours = 0.0;
        }
    } // end class

    public class TPNoteDetail
    {
        public string Note { get; set; }
    }
    public class TPMetricDetails
    {
        public string Name { get; set; }
        public string Value { get; set; }
        public string Unit { get; set; }
    }

    /// <summary>
    /// Keeps raw numeric totals and exposes them as formatted strings. The setters parse text, and
    /// AddValues accumulates raw values.
    /// </summary>
    public class TPActivityDetails
    {
        private double _EstimatedCost = 0;
        private double _EstimatedCostLabor = 0;
        private double _LaborRequirement = 0;
        private string projCurrencySymbol;
        /// <summary>
        /// The symbol is put in front of both cost strings. It is not applied to the hours string.
        /// </summary>
        public TPActivityDetails(string currencySymbol)
        {
            this.projCurrencySymbol = currencySymbol;
        }
        public string Name { get; set; }

        /// <summary>
        /// For example, a symbol of "$" and a raw value of 1234.6 display as "$1,235" in an en-US
        /// culture.
        /// </summary>
        public string EstimatedCost
        {
            get { return String.Format("{0}{1:N0}",this.projCurrencySymbol, Math.Round(_EstimatedCost)); }
            set 
            {
                double iVal = 0;
                // Text that does not parse sets the value to 0 rather than throwing.
                if (!double.TryParse(value, out iVal))
                    iVal = 0;
                _EstimatedCost = iVal;
            }
        }

        public double GetRawEstimatedCost()
        {
            return _EstimatedCost;
        }

        /// <summary>
        /// Adds to the running totals rather than replacing them, so repeated calls sum values from
        /// several sources.
        /// </summary>
        public void AddValues(double ec, double ecl, double lr)
        {
            this._EstimatedCost += ec;
            this._EstimatedCostLabor += ecl;
            this._LaborRequirement += lr;
        }

        public string EstimatedCostLabor
        {
            get { return String.Format("{0}{1:N0}", this.projCurrencySymbol, Math.Round(_EstimatedCostLabor)); }
            set 
            {
                double iVal = 0;
                if (!double.TryParse(value, out iVal))
                    iVal = 0;

                _EstimatedCostLabor = iVal;
            }
        }

        public double GetRawEstimatedCostLabor()
        {
            return _EstimatedCostLabor;
        }

        public string LaborRequirement
        {
            // Rounds to whole hours. For example, 37.6 shows as "38 hours".
            get { return String.Format("{0} hours", Math.Round(_LaborRequirement)); }
            set 
            {
                double iVal = 0;
                if (!double.TryParse(value, out iVal))
                    iVal = 0;

                _LaborRequirement = iVal;
            }
        }

        public double GetRawLaborRequirement()
        {
            return _LaborRequirement;
        }
    }


    public class TPInput
    {
        public string Name { get; set; }
        public string Value { get; set; }
        public string Unit { get; set; }
        public string Note { get; set; }
    }

    /// <summary>
    /// Carries the project that closed to event handlers.
    /// </summary>
    public class TPProject_ProjectClosedArgs : EventArgs
    {
        public TPProject _proj { get; private set; }

        public TPProject_ProjectClosedArgs(TPProject proj)
        {
            this._proj = proj;
        }
    }

    public class TPProject_ProjectClosingArgs : EventArgs
    {
        public TPProject _proj { get; private set; }

        public TPProject_ProjectClosingArgs(TPProject proj)
        {
            this._proj = proj;
        }
    }

    /// <summary>
    /// Carries the project's new dirty flag to event handlers.
    /// </summary>
    public class TPProject_ProjectDirtyStatusArgs : EventArgs
    {
        public bool _isDirty { get; private set; }

        public TPProject_ProjectDirtyStatusArgs(bool isDirty)
        {
            this._isDirty = isDirty;
        }
    }
}
