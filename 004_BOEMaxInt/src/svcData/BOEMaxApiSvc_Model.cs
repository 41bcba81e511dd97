namespace BOEMaxInt.svcData {
    using System.Runtime.Serialization;
    
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="ProjectTbl", Namespace="http://schemas.datacontract.org/2004/07/BOEMaxApiSvc")]
    [System.SerializableAttribute()]
    public partial class ProjectTbl : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string assignmentcodestructure1Field;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string assignmentcodestructure2Field;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string assignmentid1Field;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string assignmentid2Field;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private decimal authunpricedworkField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private bool baselinesetField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private decimal bestcaseField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string calendarField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string classificationField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string classificationdispField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private decimal contbudgetbaseField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private decimal contceilingField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string contractcityField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string contractcountryField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string contractnameField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string contractnumberField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string contractorField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string contractstateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string contractzipField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime currentperiodField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string defaultdebitacctField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string descriptionField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private bool documentauditingField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string dunsField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private decimal eaccontceilingField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private decimal eacestimatedpriceField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private decimal eacmanagementreserveField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private decimal eacundistributedbudgetField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime enddateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string estimateunitsField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string estimateunitsdisplayField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private decimal estimateunitstohoursField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime evmsacceptanceField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private decimal feeField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string locationField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private decimal managementreserveField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private decimal mostlikelyField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private decimal negotiatedcostField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private decimal orignegotiatedcostField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private decimal overtargetbaselineField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string phaseField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime productiondateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string projectField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string projectlocationField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private decimal quantityField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ratestructureField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string repnameField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string reptitleField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string resourcestructureField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string shareratioField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string spreadnameField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.DateTime startdateField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private decimal targetpriceField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string typeField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private decimal undistributedbudgetField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private bool useparametricsField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<int> versionField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private decimal worstcaseField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string wpidField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string assignmentcodestructure1 {
            get {
                return this.assignmentcodestructure1Field;
            }
            set {
                if ((object.ReferenceEquals(this.assignmentcodestructure1Field, value) != true)) {
                    this.assignmentcodestructure1Field = value;
                    this.RaisePropertyChanged("assignmentcodestructure1");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string assignmentcodestructure2 {
            get {
                return this.assignmentcodestructure2Field;
            }
            set {
                if ((object.ReferenceEquals(this.assignmentcodestructure2Field, value) != true)) {
                    this.assignmentcodestructure2Field = value;
                    this.RaisePropertyChanged("assignmentcodestructure2");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string assignmentid1 {
            get {
                return this.assignmentid1Field;
            }
            set {
                if ((object.ReferenceEquals(this.assignmentid1Field, value) != true)) {
                    this.assignmentid1Field = value;
                    this.RaisePropertyChanged("assignmentid1");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string assignmentid2 {
            get {
                return this.assignmentid2Field;
            }
            set {
                if ((object.ReferenceEquals(this.assignmentid2Field, value) != true)) {
                    this.assignmentid2Field = value;
                    this.RaisePropertyChanged("assignmentid2");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public decimal authunpricedwork {
            get {
                return this.authunpricedworkField;
            }
            set {
                if ((this.authunpricedworkField.Equals(value) != true)) {
                    this.authunpricedworkField = value;
                    this.RaisePropertyChanged("authunpricedwork");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public bool baselineset {
            get {
                return this.baselinesetField;
            }
            set {
                if ((this.baselinesetField.Equals(value) != true)) {
                    this.baselinesetField = value;
                    this.RaisePropertyChanged("baselineset");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public decimal bestcase {
            get {
                return this.bestcaseField;
            }
            set {
                if ((this.bestcaseField.Equals(value) != true)) {
                    this.bestcaseField = value;
                    this.RaisePropertyChanged("bestcase");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string calendar {
            get {
                return this.calendarField;
            }
            set {
                if ((object.ReferenceEquals(this.calendarField, value) != true)) {
                    this.calendarField = value;
                    this.RaisePropertyChanged("calendar");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string classification {
            get {
                return this.classificationField;
            }
            set {
                if ((object.ReferenceEquals(this.classificationField, value) != true)) {
                    this.classificationField = value;
                    this.RaisePropertyChanged("classification");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string classificationdisp {
            get {
                return this.classificationdispField;
            }
            set {
                if ((object.ReferenceEquals(this.classificationdispField, value) != true)) {
                    this.classificationdispField = value;
                    this.RaisePropertyChanged("classificationdisp");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public decimal contbudgetbase {
            get {
                return this.contbudgetbaseField;
            }
            set {
                if ((this.contbudgetbaseField.Equals(value) != true)) {
                    this.contbudgetbaseField = value;
                    this.RaisePropertyChanged("contbudgetbase");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public decimal contceiling {
            get {
                return this.contceilingField;
            }
            set {
                if ((this.contceilingField.Equals(value) != true)) {
                    this.contceilingField = value;
                    this.RaisePropertyChanged("contceiling");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string contractcity {
            get {
                return this.contractcityField;
            }
            set {
                if ((object.ReferenceEquals(this.contractcityField, value) != true)) {
                    this.contractcityField = value;
                    this.RaisePropertyChanged("contractcity");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string contractcountry {
            get {
                return this.contractcountryField;
            }
            set {
                if ((object.ReferenceEquals(this.contractcountryField, value) != true)) {
                    this.contractcountryField = value;
                    this.RaisePropertyChanged("contractcountry");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string contractname {
            get {
                return this.contractnameField;
            }
            set {
                if ((object.ReferenceEquals(this.contractnameField, value) != true)) {
                    this.contractnameField = value;
                    this.RaisePropertyChanged("contractname");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string contractnumber {
            get {
                return this.contractnumberField;
            }
            set {
                if ((object.ReferenceEquals(this.contractnumberField, value) != true)) {
                    this.contractnumberField = value;
                    this.RaisePropertyChanged("contractnumber");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string contractor {
            get {
                return this.contractorField;
            }
            set {
                if ((object.ReferenceEquals(this.contractorField, value) != true)) {
                    this.contractorField = value;
                    this.RaisePropertyChanged("contractor");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string contractstate {
            get {
                return this.contractstateField;
            }
            set {
                if ((object.ReferenceEquals(this.contractstateField, value) != true)) {
                    this.contractstateField = value;
                    this.RaisePropertyChanged("contractstate");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string contractzip {
            get {
                return this.contractzipField;
            }
            set {
                if ((object.ReferenceEquals(this.contractzipField, value) != true)) {
                    this.contractzipField = value;
                    this.RaisePropertyChanged("contractzip");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime currentperiod {
            get {
                return this.currentperiodField;
            }
            set {
                if ((this.currentperiodField.Equals(value) != true)) {
                    this.currentperiodField = value;
                    this.RaisePropertyChanged("currentperiod");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string defaultdebitacct {
            get {
                return this.defaultdebitacctField;
            }
            set {
                if ((object.ReferenceEquals(this.defaultdebitacctField, value) != true)) {
                    this.defaultdebitacctField = value;
                    this.RaisePropertyChanged("defaultdebitacct");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string description {
            get {
                return this.descriptionField;
            }
            set {
                if ((object.ReferenceEquals(this.descriptionField, value) != true)) {
                    this.descriptionField = value;
                    this.RaisePropertyChanged("description");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public bool documentauditing {
            get {
                return this.documentauditingField;
            }
            set {
                if ((this.documentauditingField.Equals(value) != true)) {
                    this.documentauditingField = value;
                    this.RaisePropertyChanged("documentauditing");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string duns {
            get {
                return this.dunsField;
            }
            set {
                if ((object.ReferenceEquals(this.dunsField, value) != true)) {
                    this.dunsField = value;
                    this.RaisePropertyChanged("duns");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public decimal eaccontceiling {
            get {
                return this.eaccontceilingField;
            }
            set {
                if ((this.eaccontceilingField.Equals(value) != true)) {
                    this.eaccontceilingField = value;
                    this.RaisePropertyChanged("eaccontceiling");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public decimal eacestimatedprice {
            get {
                return this.eacestimatedpriceField;
            }
            set {
                if ((this.eacestimatedpriceField.Equals(value) != true)) {
                    this.eacestimatedpriceField = value;
                    this.RaisePropertyChanged("eacestimatedprice");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public decimal eacmanagementreserve {
            get {
                return this.eacmanagementreserveField;
            }
            set {
                if ((this.eacmanagementreserveField.Equals(value) != true)) {
                    this.eacmanagementreserveField = value;
                    this.RaisePropertyChanged("eacmanagementreserve");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public decimal eacundistributedbudget {
            get {
                return this.eacundistributedbudgetField;
            }
            set {
                if ((this.eacundistributedbudgetField.Equals(value) != true)) {
                    this.eacundistributedbudgetField = value;
                    this.RaisePropertyChanged("eacundistributedbudget");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime enddate {
            get {
                return this.enddateField;
            }
            set {
                if ((this.enddateField.Equals(value) != true)) {
                    this.enddateField = value;
                    this.RaisePropertyChanged("enddate");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string estimateunits {
            get {
                return this.estimateunitsField;
            }
            set {
                if ((object.ReferenceEquals(this.estimateunitsField, value) != true)) {
                    this.estimateunitsField = value;
                    this.RaisePropertyChanged("estimateunits");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string estimateunitsdisplay {
            get {
                return this.estimateunitsdisplayField;
            }
            set {
                if ((object.ReferenceEquals(this.estimateunitsdisplayField, value) != true)) {
                    this.estimateunitsdisplayField = value;
                    this.RaisePropertyChanged("estimateunitsdisplay");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public decimal estimateunitstohours {
            get {
                return this.estimateunitstohoursField;
            }
            set {
                if ((this.estimateunitstohoursField.Equals(value) != true)) {
                    this.estimateunitstohoursField = value;
                    this.RaisePropertyChanged("estimateunitstohours");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime evmsacceptance {
            get {
                return this.evmsacceptanceField;
            }
            set {
                if ((this.evmsacceptanceField.Equals(value) != true)) {
                    this.evmsacceptanceField = value;
                    this.RaisePropertyChanged("evmsacceptance");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public decimal fee {
            get {
                return this.feeField;
            }
            set {
                if ((this.feeField.Equals(value) != true)) {
                    this.feeField = value;
                    this.RaisePropertyChanged("fee");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string location {
            get {
                return this.locationField;
            }
            set {
                if ((object.ReferenceEquals(this.locationField, value) != true)) {
                    this.locationField = value;
                    this.RaisePropertyChanged("location");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public decimal managementreserve {
            get {
                return this.managementreserveField;
            }
            set {
                if ((this.managementreserveField.Equals(value) != true)) {
                    this.managementreserveField = value;
                    this.RaisePropertyChanged("managementreserve");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public decimal mostlikely {
            get {
                return this.mostlikelyField;
            }
            set {
                if ((this.mostlikelyField.Equals(value) != true)) {
                    this.mostlikelyField = value;
                    this.RaisePropertyChanged("mostlikely");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public decimal negotiatedcost {
            get {
                return this.negotiatedcostField;
            }
            set {
                if ((this.negotiatedcostField.Equals(value) != true)) {
                    this.negotiatedcostField = value;
                    this.RaisePropertyChanged("negotiatedcost");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public decimal orignegotiatedcost {
            get {
                return this.orignegotiatedcostField;
            }
            set {
                if ((this.orignegotiatedcostField.Equals(value) != true)) {
                    this.orignegotiatedcostField = value;
                    this.RaisePropertyChanged("orignegotiatedcost");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public decimal overtargetbaseline {
            get {
                return this.overtargetbaselineField;
            }
            set {
                if ((this.overtargetbaselineField.Equals(value) != true)) {
                    this.overtargetbaselineField = value;
                    this.RaisePropertyChanged("overtargetbaseline");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string phase {
            get {
                return this.phaseField;
            }
            set {
                if ((object.ReferenceEquals(this.phaseField, value) != true)) {
                    this.phaseField = value;
                    this.RaisePropertyChanged("phase");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime productiondate {
            get {
                return this.productiondateField;
            }
            set {
                if ((this.productiondateField.Equals(value) != true)) {
                    this.productiondateField = value;
                    this.RaisePropertyChanged("productiondate");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string project {
            get {
                return this.projectField;
            }
            set {
                if ((object.ReferenceEquals(this.projectField, value) != true)) {
                    this.projectField = value;
                    this.RaisePropertyChanged("project");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string projectlocation {
            get {
                return this.projectlocationField;
            }
            set {
                if ((object.ReferenceEquals(this.projectlocationField, value) != true)) {
                    this.projectlocationField = value;
                    this.RaisePropertyChanged("projectlocation");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public decimal quantity {
            get {
                return this.quantityField;
            }
            set {
                if ((this.quantityField.Equals(value) != true)) {
                    this.quantityField = value;
                    this.RaisePropertyChanged("quantity");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string ratestructure {
            get {
                return this.ratestructureField;
            }
            set {
                if ((object.ReferenceEquals(this.ratestructureField, value) != true)) {
                    this.ratestructureField = value;
                    this.RaisePropertyChanged("ratestructure");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string repname {
            get {
                return this.repnameField;
            }
            set {
                if ((object.ReferenceEquals(this.repnameField, value) != true)) {
                    this.repnameField = value;
                    this.RaisePropertyChanged("repname");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string reptitle {
            get {
                return this.reptitleField;
            }
            set {
                if ((object.ReferenceEquals(this.reptitleField, value) != true)) {
                    this.reptitleField = value;
                    this.RaisePropertyChanged("reptitle");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string resourcestructure {
            get {
                return this.resourcestructureField;
            }
            set {
                if ((object.ReferenceEquals(this.resourcestructureField, value) != true)) {
                    this.resourcestructureField = value;
                    this.RaisePropertyChanged("resourcestructure");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string shareratio {
            get {
                return this.shareratioField;
            }
            set {
                if ((object.ReferenceEquals(this.shareratioField, value) != true)) {
                    this.shareratioField = value;
                    this.RaisePropertyChanged("shareratio");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string spreadname {
            get {
                return this.spreadnameField;
            }
            set {
                if ((object.ReferenceEquals(this.spreadnameField, value) != true)) {
                    this.spreadnameField = value;
                    this.RaisePropertyChanged("spreadname");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.DateTime startdate {
            get {
                return this.startdateField;
            }
            set {
                if ((this.startdateField.Equals(value) != true)) {
                    this.startdateField = value;
                    this.RaisePropertyChanged("startdate");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public decimal targetprice {
            get {
                return this.targetpriceField;
            }
            set {
                if ((this.targetpriceField.Equals(value) != true)) {
                    this.targetpriceField = value;
                    this.RaisePropertyChanged("targetprice");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string type {
            get {
                return this.typeField;
            }
            set {
                if ((object.ReferenceEquals(this.typeField, value) != true)) {
                    this.typeField = value;
                    this.RaisePropertyChanged("type");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public decimal undistributedbudget {
            get {
                return this.undistributedbudgetField;
            }
            set {
                if ((this.undistributedbudgetField.Equals(value) != true)) {
                    this.undistributedbudgetField = value;
                    this.RaisePropertyChanged("undistributedbudget");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public bool useparametrics {
            get {
                return this.useparametricsField;
            }
            set {
                if ((this.useparametricsField.Equals(value) != true)) {
                    this.useparametricsField = value;
                    this.RaisePropertyChanged("useparametrics");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> version {
            get {
                return this.versionField;
            }
            set {
                if ((this.versionField.Equals(value) != true)) {
                    this.versionField = value;
                    this.RaisePropertyChanged("version");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public decimal worstcase {
            get {
                return this.worstcaseField;
            }
            set {
                if ((this.worstcaseField.Equals(value) != true)) {
                    this.worstcaseField = value;
                    this.RaisePropertyChanged("worstcase");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string wpid {
            get {
                return this.wpidField;
            }
            set {
                if ((object.ReferenceEquals(this.wpidField, value) != true)) {
                    this.wpidField = value;
                    this.RaisePropertyChanged("wpid");
                }
            }
        }
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="RateStructureTbl", Namespace="http://schemas.datacontract.org/2004/07/BOEMaxApiSvc")]
    [System.SerializableAttribute()]
    public partial class RateStructureTbl : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string calendarField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string descriptionField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string ratestructureField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string calendar {
            get {
                return this.calendarField;
            }
            set {
                if ((object.ReferenceEquals(this.calendarField, value) != true)) {
                    this.calendarField = value;
                    this.RaisePropertyChanged("calendar");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string description {
            get {
                return this.descriptionField;
            }
            set {
                if ((object.ReferenceEquals(this.descriptionField, value) != true)) {
                    this.descriptionField = value;
                    this.RaisePropertyChanged("description");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string ratestructure {
            get {
                return this.ratestructureField;
            }
            set {
                if ((object.ReferenceEquals(this.ratestructureField, value) != true)) {
                    this.ratestructureField = value;
                    this.RaisePropertyChanged("ratestructure");
                }
            }
        }
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="RateGroupTbl", Namespace="http://schemas.datacontract.org/2004/07/BOEMaxApiSvc")]
    [System.SerializableAttribute()]
    public partial class RateGroupTbl : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string rategroupField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string rategroupdescriptionField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string rategroup {
            get {
                return this.rategroupField;
            }
            set {
                if ((object.ReferenceEquals(this.rategroupField, value) != true)) {
                    this.rategroupField = value;
                    this.RaisePropertyChanged("rategroup");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string rategroupdescription {
            get {
                return this.rategroupdescriptionField;
            }
            set {
                if ((object.ReferenceEquals(this.rategroupdescriptionField, value) != true)) {
                    this.rategroupdescriptionField = value;
                    this.RaisePropertyChanged("rategroupdescription");
                }
            }
        }
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="RateClassTbl", Namespace="http://schemas.datacontract.org/2004/07/BOEMaxApiSvc")]
    [System.SerializableAttribute()]
    public partial class RateClassTbl : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string descriptionField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private bool isdefaultField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string rateclassField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<int> sortorderField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string description {
            get {
                return this.descriptionField;
            }
            set {
                if ((object.ReferenceEquals(this.descriptionField, value) != true)) {
                    this.descriptionField = value;
                    this.RaisePropertyChanged("description");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public bool isdefault {
            get {
                return this.isdefaultField;
            }
            set {
                if ((this.isdefaultField.Equals(value) != true)) {
                    this.isdefaultField = value;
                    this.RaisePropertyChanged("isdefault");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string rateclass {
            get {
                return this.rateclassField;
            }
            set {
                if ((object.ReferenceEquals(this.rateclassField, value) != true)) {
                    this.rateclassField = value;
                    this.RaisePropertyChanged("rateclass");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> sortorder {
            get {
                return this.sortorderField;
            }
            set {
                if ((this.sortorderField.Equals(value) != true)) {
                    this.sortorderField = value;
                    this.RaisePropertyChanged("sortorder");
                }
            }
        }
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
    
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Runtime.Serialization", "4.0.0.0")]
    [System.Runtime.Serialization.DataContractAttribute(Name="RateUnitTbl", Namespace="http://schemas.datacontract.org/2004/07/BOEMaxApiSvc")]
    [System.SerializableAttribute()]
    public partial class RateUnitTbl : object, System.Runtime.Serialization.IExtensibleDataObject, System.ComponentModel.INotifyPropertyChanged {
        
        [System.NonSerializedAttribute()]
        private System.Runtime.Serialization.ExtensionDataObject extensionDataField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private System.Nullable<int> fromqtyField;
        
        [System.Runtime.Serialization.OptionalFieldAttribute()]
        private string rategroupField;
        
        [global::System.ComponentModel.BrowsableAttribute(false)]
        public System.Runtime.Serialization.ExtensionDataObject ExtensionData {
            get {
                return this.extensionDataField;
            }
            set {
                this.extensionDataField = value;
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public System.Nullable<int> fromqty {
            get {
                return this.fromqtyField;
            }
            set {
                if ((this.fromqtyField.Equals(value) != true)) {
                    this.fromqtyField = value;
                    this.RaisePropertyChanged("fromqty");
                }
            }
        }
        
        [System.Runtime.Serialization.DataMemberAttribute()]
        public string rategroup {
            get {
                return this.rategroupField;
            }
            set {
                if ((object.ReferenceEquals(this.rategroupField, value) != true)) {
                    this.rategroupField = value;
                    this.RaisePropertyChanged("rategroup");
                }
            }
        }
        
        public event System.ComponentModel.PropertyChangedEventHandler PropertyChanged;
        
        protected void RaisePropertyChanged(string propertyName) {
            System.ComponentModel.PropertyChangedEventHandler propertyChanged = this.PropertyChanged;
            if ((propertyChanged != null)) {
                propertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
