namespace BOEMaxInt.svcData {
    using System.Diagnostics;
    using System.ServiceModel;

    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    public class ApiDataServiceClient : System.ServiceModel.ClientBase<ApiDataService>, ApiDataService {
        
        public ApiDataServiceClient() {
        }
        
        public ApiDataServiceClient(string endpointConfigurationName) : 
                base(endpointConfigurationName) {
        }
        
        public ApiDataServiceClient(string endpointConfigurationName, string remoteAddress) : 
                base(endpointConfigurationName, remoteAddress) {
        }
        
        public ApiDataServiceClient(string endpointConfigurationName, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(endpointConfigurationName, remoteAddress) {
        }
        
        public ApiDataServiceClient(System.ServiceModel.Channels.Binding binding, System.ServiceModel.EndpointAddress remoteAddress) : 
                base(binding, remoteAddress) {
        }
        
        public ProjectTbl[] GetAllProjects(ClientCred clientCred) {
            return base.Channel.GetAllProjects(clientCred);
        }
        
        public ProjectTbl[] GetAllProjectsByUser(DataTablesProgramAccess access, ClientCred clientCred) {
            return base.Channel.GetAllProjectsByUser(access, clientCred);
        }
        
        public ProjectTbl[] GetProject(string project, ClientCred clientCred) {
            return base.Channel.GetProject(project, clientCred);
        }
        
        public RateStructureTbl[] GetAllRateStructures(ClientCred clientCred) {
            return base.Channel.GetAllRateStructures(clientCred);
        }
        
        public RateStructureTbl[] GetRateStructure(string rateStructure, ClientCred clientCred) {
            return base.Channel.GetRateStructure(rateStructure, clientCred);
        }
        
        public RateGroupTbl[] GetRateGroupsByRateStructure(string rateStructure, ClientCred clientCred) {
            return base.Channel.GetRateGroupsByRateStructure(rateStructure, clientCred);
        }
        
        public RateClassTbl[] GetRateClassesByRateStructure(string rateStructure, ClientCred clientCred) {
            return base.Channel.GetRateClassesByRateStructure(rateStructure, clientCred);
        }
        
        public RateUnitTbl[] GetRateUnitsByRateStructure(string rateStructure, ClientCred clientCred) {
            return base.Channel.GetRateUnitsByRateStructure(rateStructure, clientCred);
        }
        
        public RateDetailTbl[] GetRateDetailsByRateStructure(string rateStructure, ClientCred clientCred) {
            return base.Channel.GetRateDetailsByRateStructure(rateStructure, clientCred);
        }
        
        public void LoadRates(string rateStructure, string description, string calendar, RateGroupTbl[] rateGroups, RateClassTbl[] rateClasses, RateUnitTbl[] rateUnits, RateDetailTbl[] rateDetails, ClientCred clientCred) {
            base.Channel.LoadRates(rateStructure, description, calendar, rateGroups, rateClasses, rateUnits, rateDetails, clientCred);
        }
        
        public ResourceStructureTbl[] GetAllResourceStructures(ClientCred clientCred) {
            return base.Channel.GetAllResourceStructures(clientCred);
        }
        
        public ResourceStructureTbl[] GetResourceStructure(string resourceStructure, ClientCred clientCred) {
            return base.Channel.GetResourceStructure(resourceStructure, clientCred);
        }
        
        public ResourceResultTbl[] GetResourceResultsByResourceStructure(string resourceStructure, ClientCred clientCred) {
            return base.Channel.GetResourceResultsByResourceStructure(resourceStructure, clientCred);
        }
        
        public ResourceDetailTbl[] GetResourceDetailsByResourceStructure(string resourceStructure, ClientCred clientCred) {
            return base.Channel.GetResourceDetailsByResourceStructure(resourceStructure, clientCred);
        }
        
        public ResourceCalculationTbl[] GetResourceCalculationsByResourceStructure(string resourceStructure, ClientCred clientCred) {
            return base.Channel.GetResourceCalculationsByResourceStructure(resourceStructure, clientCred);
        }
        
        public ResourceCERTbl[] GetResourceCERByResourceStructure(string resourceStructure, ClientCred clientCred) {
            return base.Channel.GetResourceCERByResourceStructure(resourceStructure, clientCred);
        }
        
        public ResourceCERResourceTbl[] GetResourceCERResourcesByResourceStructure(string resourceStructure, ClientCred clientCred) {
            return base.Channel.GetResourceCERResourcesByResourceStructure(resourceStructure, clientCred);
        }
        
        public CodeFieldTbl[] GetResourceCodeFieldsByResourceStructure(string resourceStructure, ClientCred clientCred) {
            return base.Channel.GetResourceCodeFieldsByResourceStructure(resourceStructure, clientCred);
        }
        
        public ResourceCodeValueTbl[] GetResourceCodeValuesByResourceStructure(string resourceStructure, ClientCred clientCred) {
            return base.Channel.GetResourceCodeValuesByResourceStructure(resourceStructure, clientCred);
        }
        
        public void LoadResources(string resourceStructure, string description, ResourceStructureType type, string rateStructure, ResourceResultTbl[] resourceResults, CodeFieldTbl[] codeFields, ResourceCodeValueTbl[] codeValues, ResourceDetailTbl[] resourceDetails, ResourceCalculationTbl[] resourceCalculations, ResourceCERTbl[] resourceCERs, ResourceCERResourceTbl[] resourceCERResources, ClientCred clientCred) {
            base.Channel.LoadResources(resourceStructure, description, type, rateStructure, resourceResults, codeFields, codeValues, resourceDetails, resourceCalculations, resourceCERs, resourceCERResources, clientCred);
        }
        
        public CalendarTbl[] GetAllCalendars(ClientCred clientCred) {
            return base.Channel.GetAllCalendars(clientCred);
        }
        
        public CalendarTbl[] GetCalendar(string calendar, ClientCred clientCred) {
            return base.Channel.GetCalendar(calendar, clientCred);
        }
        
        public CalendarDetailTbl[] GetCalendarDetailsByCalendar(string calendar, ClientCred clientCred) {
            return base.Channel.GetCalendarDetailsByCalendar(calendar, clientCred);
        }
        
        public CalendarHolidayTbl[] GetCalendarHolidaysByCalendar(string calendar, ClientCred clientCred) {
            return base.Channel.GetCalendarHolidaysByCalendar(calendar, clientCred);
        }
        
        public CalendarReportingSetTbl[] GetCalendarReportingSetsByCalendar(string calendar, ClientCred clientCred) {
            return base.Channel.GetCalendarReportingSetsByCalendar(calendar, clientCred);
        }
        
        public CalendarHoursSetTbl[] GetCalendarHoursSetsByCalendar(string calendar, ClientCred clientCred) {
            return base.Channel.GetCalendarHoursSetsByCalendar(calendar, clientCred);
        }
        
        public CalendarHoursSetHoursTbl[] GetCalendarHoursSetHoursByCalendar(string calendar, ClientCred clientCred) {
            return base.Channel.GetCalendarHoursSetHoursByCalendar(calendar, clientCred);
        }
        
        public void ImportActuals(string project, string costCode, bool cumToDate, ImportActualsTbl[] actuals, ClientCred clientCred) {
            base.Channel.ImportActuals(project, costCode, cumToDate, actuals, clientCred);
        }
        
        public void ImportForecast(string project, string costCode, ImportForecastTbl[] forecast, ClientCred clientCred) {
            base.Channel.ImportForecast(project, costCode, forecast, clientCred);
        }
        
        public void ImportBudget(string project, BudgetTbl[] budget, ClientCred clientCred) {
            base.Channel.ImportBudget(project, budget, clientCred);
        }
        
        public BudgetTbl[] ExportBudget(string project, ClientCred clientCred) {
            return base.Channel.ExportBudget(project, clientCred);
        }
        
        public CodeStructureTbl[] GetAllCodeStructures(ClientCred clientCred) {
            return base.Channel.GetAllCodeStructures(clientCred);
        }
        
        public CodeStructureTbl[] GetCodeStructure(string codeStructure, ClientCred clientCred) {
            return base.Channel.GetCodeStructure(codeStructure, clientCred);
        }
        
        public CodeDetailTbl[] GetCodeDetails(string codeStructure, ClientCred clientCred) {
            return base.Channel.GetCodeDetails(codeStructure, clientCred);
        }
        
        public void LoadCodes(CodeStructureTbl codeStructureTbl, CodeDetailTbl[] codeDetails, ClientCred clientCred) {
            base.Channel.LoadCodes(codeStructureTbl, codeDetails, clientCred);
        }
    }
}
