#pragma warning disable 1591

namespace BOEMaxInt.svcData {
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.ServiceContractAttribute(Namespace="data.service", ConfigurationName="svcData.ApiDataService")]
    public interface ApiDataService {
        
        [System.ServiceModel.OperationContractAttribute(Action="data.service/ApiDataService/GetAllProjects", ReplyAction="data.service/ApiDataService/GetAllProjectsResponse")]
        BOEMaxInt.svcData.ProjectTbl[] GetAllProjects(ClientCred clientCred);
        
        [System.ServiceModel.OperationContractAttribute(Action="data.service/ApiDataService/GetAllProjectsByUser", ReplyAction="data.service/ApiDataService/GetAllProjectsByUserResponse")]
        BOEMaxInt.svcData.ProjectTbl[] GetAllProjectsByUser(BOEMaxInt.svcData.DataTablesProgramAccess access, ClientCred clientCred);
        
        [System.ServiceModel.OperationContractAttribute(Action="data.service/ApiDataService/GetProject", ReplyAction="data.service/ApiDataService/GetProjectResponse")]
        BOEMaxInt.svcData.ProjectTbl[] GetProject(string project, ClientCred clientCred);
        
        [System.ServiceModel.OperationContractAttribute(Action="data.service/ApiDataService/GetAllRateStructures", ReplyAction="data.service/ApiDataService/GetAllRateStructuresResponse")]
        BOEMaxInt.svcData.RateStructureTbl[] GetAllRateStructures(ClientCred clientCred);
        
        [System.ServiceModel.OperationContractAttribute(Action="data.service/ApiDataService/GetRateStructure", ReplyAction="data.service/ApiDataService/GetRateStructureResponse")]
        BOEMaxInt.svcData.RateStructureTbl[] GetRateStructure(string rateStructure, ClientCred clientCred);
        
        [System.ServiceModel.OperationContractAttribute(Action="data.service/ApiDataService/GetRateGroupsByRateStructure", ReplyAction="data.service/ApiDataService/GetRateGroupsByRateStructureResponse")]
        BOEMaxInt.svcData.RateGroupTbl[] GetRateGroupsByRateStructure(string rateStructure, ClientCred clientCred);
        
        [System.ServiceModel.OperationContractAttribute(Action="data.service/ApiDataService/GetRateClassesByRateStructure", ReplyAction="data.service/ApiDataService/GetRateClassesByRateStructureResponse")]
        BOEMaxInt.svcData.RateClassTbl[] GetRateClassesByRateStructure(string rateStructure, ClientCred clientCred);
        
        [System.ServiceModel.OperationContractAttribute(Action="data.service/ApiDataService/GetRateUnitsByRateStructure", ReplyAction="data.service/ApiDataService/GetRateUnitsByRateStructureResponse")]
        BOEMaxInt.svcData.RateUnitTbl[] GetRateUnitsByRateStructure(string rateStructure, ClientCred clientCred);
        
        [System.ServiceModel.OperationContractAttribute(Action="data.service/ApiDataService/GetRateDetailsByRateStructure", ReplyAction="data.service/ApiDataService/GetRateDetailsByRateStructureResponse")]
        BOEMaxInt.svcData.RateDetailTbl[] GetRateDetailsByRateStructure(string rateStructure, ClientCred clientCred);
        
        [System.ServiceModel.OperationContractAttribute(Action="data.service/ApiDataService/LoadRates", ReplyAction="data.service/ApiDataService/LoadRatesResponse")]
        void LoadRates(string rateStructure, string description, string calendar, BOEMaxInt.svcData.RateGroupTbl[] rateGroups, BOEMaxInt.svcData.RateClassTbl[] rateClasses, BOEMaxInt.svcData.RateUnitTbl[] rateUnits, BOEMaxInt.svcData.RateDetailTbl[] rateDetails, ClientCred clientCred);
        
        [System.ServiceModel.OperationContractAttribute(Action="data.service/ApiDataService/GetAllResourceStructures", ReplyAction="data.service/ApiDataService/GetAllResourceStructuresResponse")]
        BOEMaxInt.svcData.ResourceStructureTbl[] GetAllResourceStructures(ClientCred clientCred);
        
        [System.ServiceModel.OperationContractAttribute(Action="data.service/ApiDataService/GetResourceStructure", ReplyAction="data.service/ApiDataService/GetResourceStructureResponse")]
        BOEMaxInt.svcData.ResourceStructureTbl[] GetResourceStructure(string resourceStructure, ClientCred clientCred);
        
        [System.ServiceModel.OperationContractAttribute(Action="data.service/ApiDataService/GetResourceResultsByResourceStructure", ReplyAction="data.service/ApiDataService/GetResourceResultsByResourceStructureResponse")]
        BOEMaxInt.svcData.ResourceResultTbl[] GetResourceResultsByResourceStructure(string resourceStructure, ClientCred clientCred);
        
        [System.ServiceModel.OperationContractAttribute(Action="data.service/ApiDataService/GetResourceDetailsByResourceStructure", ReplyAction="data.service/ApiDataService/GetResourceDetailsByResourceStructureResponse")]
        BOEMaxInt.svcData.ResourceDetailTbl[] GetResourceDetailsByResourceStructure(string resourceStructure, ClientCred clientCred);
        
        [System.ServiceModel.OperationContractAttribute(Action="data.service/ApiDataService/GetResourceCalculationsByResourceStructure", ReplyAction="data.service/ApiDataService/GetResourceCalculationsByResourceStructureResponse")]
        BOEMaxInt.svcData.ResourceCalculationTbl[] GetResourceCalculationsByResourceStructure(string resourceStructure, ClientCred clientCred);
        
        [System.ServiceModel.OperationContractAttribute(Action="data.service/ApiDataService/GetResourceCERByResourceStructure", ReplyAction="data.service/ApiDataService/GetResourceCERByResourceStructureResponse")]
        BOEMaxInt.svcData.ResourceCERTbl[] GetResourceCERByResourceStructure(string resourceStructure, ClientCred clientCred);
        
        [System.ServiceModel.OperationContractAttribute(Action="data.service/ApiDataService/GetResourceCERResourcesByResourceStructure", ReplyAction="data.service/ApiDataService/GetResourceCERResourcesByResourceStructureResponse")]
        BOEMaxInt.svcData.ResourceCERResourceTbl[] GetResourceCERResourcesByResourceStructure(string resourceStructure, ClientCred clientCred);
        
        [System.ServiceModel.OperationContractAttribute(Action="data.service/ApiDataService/GetResourceCodeFieldsByResourceStructure", ReplyAction="data.service/ApiDataService/GetResourceCodeFieldsByResourceStructureResponse")]
        BOEMaxInt.svcData.CodeFieldTbl[] GetResourceCodeFieldsByResourceStructure(string resourceStructure, ClientCred clientCred);
        
        [System.ServiceModel.OperationContractAttribute(Action="data.service/ApiDataService/GetResourceCodeValuesByResourceStructure", ReplyAction="data.service/ApiDataService/GetResourceCodeValuesByResourceStructureResponse")]
        BOEMaxInt.svcData.ResourceCodeValueTbl[] GetResourceCodeValuesByResourceStructure(string resourceStructure, ClientCred clientCred);
        
        [System.ServiceModel.OperationContractAttribute(Action="data.service/ApiDataService/LoadResources", ReplyAction="data.service/ApiDataService/LoadResourcesResponse")]
        void LoadResources(string resourceStructure, string description, BOEMaxInt.svcData.ResourceStructureType type, string rateStructure, BOEMaxInt.svcData.ResourceResultTbl[] resourceResults, BOEMaxInt.svcData.CodeFieldTbl[] codeFields, BOEMaxInt.svcData.ResourceCodeValueTbl[] codeValues, BOEMaxInt.svcData.ResourceDetailTbl[] resourceDetails, BOEMaxInt.svcData.ResourceCalculationTbl[] resourceCalculations, BOEMaxInt.svcData.ResourceCERTbl[] resourceCERs, BOEMaxInt.svcData.ResourceCERResourceTbl[] resourceCERResources, ClientCred clientCred);
        
        [System.ServiceModel.OperationContractAttribute(Action="data.service/ApiDataService/GetAllCalendars", ReplyAction="data.service/ApiDataService/GetAllCalendarsResponse")]
        BOEMaxInt.svcData.CalendarTbl[] GetAllCalendars(ClientCred clientCred);
        
        [System.ServiceModel.OperationContractAttribute(Action="data.service/ApiDataService/GetCalendar", ReplyAction="data.service/ApiDataService/GetCalendarResponse")]
        BOEMaxInt.svcData.CalendarTbl[] GetCalendar(string calendar, ClientCred clientCred);
        
        [System.ServiceModel.OperationContractAttribute(Action="data.service/ApiDataService/GetCalendarDetailsByCalendar", ReplyAction="data.service/ApiDataService/GetCalendarDetailsByCalendarResponse")]
        BOEMaxInt.svcData.CalendarDetailTbl[] GetCalendarDetailsByCalendar(string calendar, ClientCred clientCred);
        
        [System.ServiceModel.OperationContractAttribute(Action="data.service/ApiDataService/GetCalendarHolidaysByCalendar", ReplyAction="data.service/ApiDataService/GetCalendarHolidaysByCalendarResponse")]
        BOEMaxInt.svcData.CalendarHolidayTbl[] GetCalendarHolidaysByCalendar(string calendar, ClientCred clientCred);
        
        [System.ServiceModel.OperationContractAttribute(Action="data.service/ApiDataService/GetCalendarReportingSetsByCalendar", ReplyAction="data.service/ApiDataService/GetCalendarReportingSetsByCalendarResponse")]
        BOEMaxInt.svcData.CalendarReportingSetTbl[] GetCalendarReportingSetsByCalendar(string calendar, ClientCred clientCred);
        
        [System.ServiceModel.OperationContractAttribute(Action="data.service/ApiDataService/GetCalendarHoursSetsByCalendar", ReplyAction="data.service/ApiDataService/GetCalendarHoursSetsByCalendarResponse")]
        BOEMaxInt.svcData.CalendarHoursSetTbl[] GetCalendarHoursSetsByCalendar(string calendar, ClientCred clientCred);
        
        [System.ServiceModel.OperationContractAttribute(Action="data.service/ApiDataService/GetCalendarHoursSetHoursByCalendar", ReplyAction="data.service/ApiDataService/GetCalendarHoursSetHoursByCalendarResponse")]
        BOEMaxInt.svcData.CalendarHoursSetHoursTbl[] GetCalendarHoursSetHoursByCalendar(string calendar, ClientCred clientCred);
        
        [System.ServiceModel.OperationContractAttribute(Action="data.service/ApiDataService/ImportActuals", ReplyAction="data.service/ApiDataService/ImportActualsResponse")]
        void ImportActuals(string project, string costCode, bool cumToDate, BOEMaxInt.svcData.ImportActualsTbl[] actuals, ClientCred clientCred);
        
        [System.ServiceModel.OperationContractAttribute(Action="data.service/ApiDataService/ImportForecast", ReplyAction="data.service/ApiDataService/ImportForecastResponse")]
        void ImportForecast(string project, string costCode, BOEMaxInt.svcData.ImportForecastTbl[] forecast, ClientCred clientCred);
        
        [System.ServiceModel.OperationContractAttribute(Action="data.service/ApiDataService/ImportBudget", ReplyAction="data.service/ApiDataService/ImportBudgetResponse")]
        void ImportBudget(string project, BOEMaxInt.svcData.BudgetTbl[] budget, ClientCred clientCred);
        
        [System.ServiceModel.OperationContractAttribute(Action="data.service/ApiDataService/ExportBudget", ReplyAction="data.service/ApiDataService/ExportBudgetResponse")]
        BOEMaxInt.svcData.BudgetTbl[] ExportBudget(string project, ClientCred clientCred);
        
        [System.ServiceModel.OperationContractAttribute(Action="data.service/ApiDataService/GetAllCodeStructures", ReplyAction="data.service/ApiDataService/GetAllCodeStructuresResponse")]
        BOEMaxInt.svcData.CodeStructureTbl[] GetAllCodeStructures(ClientCred clientCred);
        
        [System.ServiceModel.OperationContractAttribute(Action="data.service/ApiDataService/GetCodeStructure", ReplyAction="data.service/ApiDataService/GetCodeStructureResponse")]
        BOEMaxInt.svcData.CodeStructureTbl[] GetCodeStructure(string codeStructure, ClientCred clientCred);

        [System.ServiceModel.OperationContractAttribute(Action="data.service/ApiDataService/GetCodeDetails", ReplyAction="data.service/ApiDataService/GetCodeDetailsResponse")]
        BOEMaxInt.svcData.CodeDetailTbl[] GetCodeDetails(string codeStructure, ClientCred clientCred);

        [System.ServiceModel.OperationContractAttribute(Action="data.service/ApiDataService/LoadCodes", ReplyAction="data.service/ApiDataService/LoadCodesResponse")]
        void LoadCodes(BOEMaxInt.svcData.CodeStructureTbl codeStructureTbl, BOEMaxInt.svcData.CodeDetailTbl[] codeDetails, ClientCred clientCred);
        }
}

#pragma warning restore 1591
