/*
 * Plain data holder for a create-project dialog: the country, escalation and PPP-year choices,
 * imported names, and what the user picked. The constructor sets only the two names, IsCanceled
 * (false) and ExistingGlobalEscal (true). The lists and dictionaries remain null until a caller
 * assigns them.
 */
using System;
using System.Collections.Generic;

namespace TruePlanningXLVM.ViewModels
{
    public class CreateProjectInfoViewModel 
    {
        public string CountryName;
        public string EscName;
        public List<string> Countries;
        public List<string> Escalations;
        public List<string> PPPYears;
        public List<string> ImportedEscalationNames;
        public Dictionary<string,string> ImportedCountryDictionary;
        public Dictionary<string,string> ImportedYearDictionary;
        public Boolean IsCanceled;
        public string SelectedCountryName;
        public string SelectedEscalName;
        public string SelectedPPPYear;
        public Boolean isMetricDefault;
        public bool ExistingGlobalEscal;
        public CreateProjectInfoViewModel()
        {
            CountryName = string.Empty;
            EscName = string.Empty;
            IsCanceled = false;
            ExistingGlobalEscal = true;
        }
    }
}
